Namespace CustomInterface
    ''' <summary>
    ''' The tests expect Enter to move focus forward and Shift+Enter to move it back.
    ''' </summary>
    Public Interface IEnterToNextControl
        Property IsEnterToNextControl() As Boolean
    End Interface

    ''' <summary>
    ''' OriginalValue stays Nothing until SetOriginalValue records the current value.
    ''' </summary>
    Public Interface IOriginalValueChanged
        ReadOnly Property IsOriginalValueChanged() As Boolean
        ReadOnly Property OriginalValue() As String
        Sub SetOriginalValue()
    End Interface
End Namespace
