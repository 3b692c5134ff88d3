''' <summary>
''' Tests NumericOnlyTextBox limited to 1 to 100: which typed characters it refuses, how
''' out-of-range text is replaced or cleared, and which clipboard texts may be pasted. Key presses
''' and the paste message reach the box's protected methods through Ui.Raise. A key counts as
''' refused when Handled comes back True. PasteWatch flags when the paste message gets to default
''' window handling, and that flag is the tests' sign that the paste was let through.
''' </summary>
Public Class NumericOnlyTextBoxTests
    Private Class PasteWatch
        Inherits NumericOnlyTextBox

        Public Pasted As Boolean

        Protected Overrides Sub DefWndProc(ByRef m As Message)
            ' Records that message 770, the one Pastes sends, reached default handling.
            If m.Msg = 770 Then Pasted = True
            MyBase.DefWndProc(m)
        End Sub
    End Class

    Private ReadOnly _box As New PasteWatch With {.MinimumValue = 1, .MaximumValue = 100}

    Private Function Refused(text As String, key As Char) As Boolean
        _box.Text = text
        _box.SelectionStart = text.Length
        Dim e As New KeyPressEventArgs(key)
        Raise(_box, "OnKeyPress", e)
        Return e.Handled
    End Function

    Private Function Pastes(text As String, clipboardText As String) As Boolean
        ' Used only to set the text and put the caret at its end, since a sign is accepted only at
        ' the start.
        Refused(text, "0"c)
        If clipboardText = "" Then Clipboard.Clear() Else Clipboard.SetText(clipboardText)
        _box.Pasted = False
        Raise(_box, "WndProc", Message.Create(_box.Handle, 770, IntPtr.Zero, IntPtr.Zero))
        Return _box.Pasted
    End Function

    <Fact>
    Public Sub DigitsALeadingMinusAndBackspacePassOtherKeysAreRefused()
        Assert.False(Refused("", "7"c))
        Assert.False(Refused("", "-"c))
        Assert.True(Refused("5", "-"c))
        Assert.False(Refused("5", ControlChars.Back))
        Assert.True(Refused("", "a"c))
        Assert.True(Refused("", "+"c))
    End Sub

    <Fact>
    Public Sub OutOfRangeNumbersAreReplacedOrCleared()
        ' Out-of-range text is moved to the nearer bound, but a lone minus sign stays as the start
        ' of a number.
        _box.ReplaceOutOfRangeNumbersWithValidNumbers = True
        _box.Text = "150"
        Assert.Equal("100", _box.Text)
        _box.Text = "0"
        Assert.Equal("1", _box.Text)
        _box.Text = "-"
        Assert.Equal("-", _box.Text)

        _box.ReplaceOutOfRangeNumbersWithValidNumbers = False
        _box.Text = "150"
        Assert.Equal("", _box.Text)
        _box.Text = "0"
        Assert.Equal("", _box.Text)

        ' While the box has focus the minimum waits for the box to be left, so 15 can be typed.
        Dim other As New TextBox With {.Top = 40}
        ' ReplaceOutOfRangeNumbersWithValidNumbers is still False here, so on leaving, 5 is below
        ' the minimum of 10 and the box is cleared.
        _box.MinimumValue = 10
        Using ShowOnForm(_box, other)
            _box.Focus()
            _box.Text = "1"
            _box.AppendText("5")
            Assert.Equal("15", _box.Text)
            _box.Text = "5"
            other.Focus()
            Application.DoEvents()
            Assert.Equal("", _box.Text)
        End Using
    End Sub

    <Fact>
    Public Sub OnlyAWholeNumberIsPastedAndASignOnlyAtTheStart()
        Using ShowOnForm(_box)
            Assert.True(Pastes("", "42"))
            Assert.True(Pastes("", "-5"))
            Assert.False(Pastes("", ""))
            Assert.False(Pastes("", "4.2"))
            Assert.False(Pastes("", "abc"))
            Assert.False(Pastes("5", "-5"))
            Assert.False(Pastes("5", "+5"))
        End Using
    End Sub
End Class
