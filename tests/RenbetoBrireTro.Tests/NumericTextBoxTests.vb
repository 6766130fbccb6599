''' <summary>
''' Drives CustomNumericTextBox through typed keys, paste messages and property setters. The tests
''' check character filtering, formatting on set and on leave, range limits and how an empty box is
''' handled.
''' </summary>
Public Class NumericTextBoxTests
    Inherits ControlTest

    ''' <summary>
    ''' Windows message number for paste, which is sent straight to WndProc.
    ''' </summary>
    Const WM_PASTE As Integer = &H302

    <Fact>
    Public Sub TypedKeysAreFiltered()
        Using f As New Form
            Dim box As New CustomNumericTextBox
            f.Controls.Add(box)
            ShowForm(f)
            box.SelectAll()
            ' The "--" ends xdotool's options so that the leading minus is typed. The letters x
            ' and a are dropped, which leaves "-12.5", and Backspace then removes the 5.
            Xdo("type -- -1x2.5a")
            Xdo("key BackSpace")
            Assert.Equal("-12.", box.Text)
        End Using
    End Sub

    <Fact>
    Public Sub PasteInsertsOnlyNumericCharactersInPlaceOfTheSelection()
        Using box As New CustomNumericTextBox
            Dim wndProc As Reflection.MethodInfo = GetType(CustomNumericTextBox).GetMethod("WndProc", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            ' Invokes the protected WndProc by reflection with a built paste message, so no real
            ' keystroke is needed.
            Dim paste As Action = Sub() wndProc.Invoke(box, {Message.Create(box.Handle, WM_PASTE, IntPtr.Zero, IntPtr.Zero)})
            ' Only the minus sign, digits and point survive: "-1,234.5円" becomes "-1234.5", and it
            ' replaces the whole selection.
            Clipboard.SetText("-1,234.5円")
            box.SelectAll()
            paste()
            Assert.Equal("-1234.5", box.Text)

            ' An image on the clipboard, and later an empty clipboard, carry no text, so pasting
            ' leaves the box unchanged.
            Clipboard.SetImage(New Bitmap(4, 4))
            box.SelectAll()
            paste()
            Assert.Equal("-1234.5", box.Text)

            Clipboard.Clear()
            paste()
            Assert.Equal("-1234.5", box.Text)
        End Using
    End Sub

    <Fact>
    Public Sub TextIsFormattedWhenSetAndWhenLeft()
        Using f As New Form
            Dim box As New CustomNumericTextBox With {.DecimalPlaces = 2, .IsThousandsSeparator = True, .ForeColor = Color.Blue, .MinusForeColor = Color.Red}
            Dim other As New TextBox With {.Top = 30}
            f.Controls.Add(box)
            f.Controls.Add(other)
            ' Setting Text formats the value with two decimals and separators. A negative value
            ' switches to MinusForeColor, while non-numeric text becomes 0.00 and brings back
            ' ForeColor.
            box.Text = "-1234.5"
            Assert.Equal("-1,234.50", box.Text)
            Assert.Equal(Color.Red, box.ForeColor)
            box.Text = "abc"
            Assert.Equal("0.00", box.Text)
            Assert.Equal(Color.Blue, box.ForeColor)

            ShowForm(f)
            box.SelectAll()
            Xdo("type 1234.567")
            other.Focus()
            ' Formatting happens when focus leaves, so the typed 1234.567 is rounded to 1,234.57.
            Assert.Equal("1,234.57", box.Text)
        End Using
    End Sub

    <Fact>
    Public Sub RangeIsEnforced()
        Using f As New Form
            Dim box As New CustomNumericTextBox With {.MaximumValue = 100, .MinimumValue = -5}
            Dim other As New TextBox With {.Top = 30}
            f.Controls.Add(box)
            f.Controls.Add(other)
            ' Neither bound may cross the other, and a Text or Value outside them throws.
            Assert.Throws(Of ArgumentException)(Sub() box.MinimumValue = 101)
            Assert.Throws(Of ArgumentException)(Sub() box.MaximumValue = -6)
            Assert.Throws(Of ArgumentOutOfRangeException)(Sub() box.Text = "101")
            Assert.Throws(Of ArgumentOutOfRangeException)(Sub() box.Value = -6)

            box.Text = "5"
            ShowForm(f)
            box.Focus()
            box.SelectAll()
            ' When focus tries to leave with 500 typed, which is over the maximum of 100, the box
            ' goes back to 5 and keeps focus.
            Xdo("type 500")
            other.Focus()
            Assert.Equal("5", box.Text)
            Assert.Same(box, f.ActiveControl)
        End Using
    End Sub

    <Fact>
    Public Sub EmptyBoxIsNullOnlyWhenAllowed()
        Using f As New Form
            Dim nullable As New CustomNumericTextBox With {.AllowNull = True, .DecimalPlaces = 1}
            Dim notNullable As New CustomNumericTextBox With {.Top = 30}
            f.Controls.Add(nullable)
            f.Controls.Add(notNullable)
            nullable.Value = 12.5D
            Assert.Equal(12.5D, nullable.Value)
            Assert.Equal("12.5", nullable.Text)

            ShowForm(f)
            For Each box In {nullable, notNullable}
                box.Focus()
                box.SelectAll()
                Xdo("key BackSpace")
            Next
            ' Moving focus back makes the second box leave. After that, the emptied nullable box
            ' stays empty and null, while the other box shows 0.
            nullable.Focus()
            Assert.True(nullable.ValueIsNull)
            Assert.Equal("", nullable.Text)
            Assert.False(notNullable.ValueIsNull)
            Assert.Equal("0", notNullable.Text)

            notNullable.Focus()
            notNullable.SelectAll()
            ' A lone minus sign counts as zero.
            Xdo("type -- -")
            Assert.Equal(0D, notNullable.Value)
        End Using
    End Sub
End Class
