''' <summary>
''' Uses real keys and direct property calls to test the two shared behaviours: Enter and
''' Shift+Enter walking the focus order, and comparison against a recorded original value. It also
''' checks that the masked box compares with the text it held when focus entered it.
''' </summary>
Public Class InterfaceTests
    Inherits ControlTest

    <Fact>
    Public Sub EnterMovesToTheNextControlAndShiftEnterBack()
        Using f As New Form
            Dim masked As New CustomMaskedTextBox With {.IsEnterToNextControl = True}
            Dim numeric As New CustomNumericTextBox With {.IsEnterToNextControl = True}
            Dim upDown As New CustomNumericUpDown With {.IsEnterToNextControl = True}
            Dim radio As New CustomRadioButton With {.IsEnterToNextControl = True, .Checked = True}
            Dim last As New TextBox
            Dim multiline As New CustomNumericTextBox With {.IsEnterToNextControl = True, .Multiline = True}
            Dim order As Control() = {masked, numeric, upDown, radio, last, multiline}
            For i As Integer = 0 To order.Length - 1
                order(i).SetBounds(0, i * 30, 150, 25)
                f.Controls.Add(order(i))
            Next
            Dim enterHandled As New List(Of Boolean)
            ' Records Handled for each carriage return reaching the hooked boxes, so the test can
            ' show that the Enter key is swallowed rather than inserted.
            Dim recordEnter As KeyPressEventHandler = Sub(s, e) If e.KeyChar = ControlChars.Cr Then enterHandled.Add(e.Handled)
            AddHandler masked.KeyPress, recordEnter
            AddHandler numeric.KeyPress, recordEnter
            ' The up-down's key events are raised by its single inner TextBox, so the handler is
            ' attached there.
            AddHandler upDown.Controls.OfType(Of TextBox).Single.KeyPress, recordEnter
            ShowForm(f)

            ' Covers the first four controls, from masked to radio. The index (i + 5) Mod 6 is the
            ' previous control in a ring of six. For i = 0 it gives 5, the multiline box, so
            ' Shift+Enter on the first control wraps to the last one.
            For i As Integer = 0 To 3
                order(i).Focus()
                Xdo("key Return")
                Assert.Same(order(i + 1), f.ActiveControl)
                order(i).Focus()
                Xdo("key shift+Return")
                Assert.Same(order((i + 5) Mod 6), f.ActiveControl)
            Next
            ' The three hooked boxes each see one Enter and one Shift+Enter, which makes six.
            ' Every one of them must have come through with Handled set.
            Assert.Equal(6, enterHandled.Count)
            Assert.DoesNotContain(False, enterHandled)

            ' In a multiline box, Enter keeps focus in that box instead of moving on.
            multiline.Focus()
            Xdo("key Return")
            Assert.Same(multiline, f.ActiveControl)
        End Using
    End Sub

    <Fact>
    Public Sub OriginalValueIsRecordedAndCompared()
        Dim masked As New CustomMaskedTextBox
        Dim numeric As New CustomNumericTextBox
        Dim upDown As New CustomNumericUpDown
        Dim radio As New CustomRadioButton
        Dim check As Action(Of CustomInterface.IOriginalValueChanged, String, Action, Action) =
            Sub(control, recorded, change, changeBack)
                ' Before anything is recorded, OriginalValue is Nothing, and a change still does
                ' not count as changed. Once the value is recorded, a change counts and changing
                ' back clears it again.
                Assert.Null(control.OriginalValue)
                change.Invoke()
                Assert.False(control.IsOriginalValueChanged)
                changeBack.Invoke()
                control.SetOriginalValue()
                Assert.Equal(recorded, control.OriginalValue)
                Assert.False(control.IsOriginalValueChanged)
                change.Invoke()
                Assert.True(control.IsOriginalValueChanged)
                changeBack.Invoke()
                Assert.False(control.IsOriginalValueChanged)
            End Sub

        ' The recorded strings show the form of each control's value: an empty text, "0" for both
        ' numeric controls and "False" for an unchecked radio button.
        check(masked, "", Sub() masked.Text = "abc", Sub() masked.Text = "")
        check(numeric, "0", Sub() numeric.Value = 5, Sub() numeric.Value = 0)
        check(upDown, "0", Sub() upDown.Value = 5, Sub() upDown.Value = 0)
        check(radio, "False", Sub() radio.Checked = True, Sub() radio.Checked = False)
    End Sub

    <Fact>
    Public Sub MaskedTextBoxComparesWithTheTextOnEntry()
        Using f As New Form
            Dim masked As New CustomMaskedTextBox
            Dim other As New TextBox With {.Top = 30}
            f.Controls.Add(masked)
            f.Controls.Add(other)
            ShowForm(f)
            other.Focus()
            Assert.False(masked.IsValueChanged)
            masked.Focus()
            Xdo("type abc")
            Assert.True(masked.IsValueChanged)
            other.Focus()
            ' Entering the box again resets the text it compares against, so the typed "abc" no
            ' longer counts as a change.
            masked.Focus()
            Assert.False(masked.IsValueChanged)
        End Using
    End Sub
End Class
