Imports BrateNo.Common.POCO

Public Class MultiEmailAddressAutoCompleteTests
    Private ReadOnly _box As New MultiEmailAddressAutoComplete With {
        .Top = 10, .Left = 20, .Width = 300,
        .Values = {New EmailAddress With {.EmailAddress = "alice@example.com", .DisplayText = "Alice"},
                   New EmailAddress With {.EmailAddress = "albert@example.com", .DisplayText = "Albert"},
                   New EmailAddress With {.EmailAddress = "bob@example.com", .DisplayText = "Bob"}}}

    ''' <summary>
    ''' Sets the text with the caret at its end and raises OnKeyUp. The suggestion list is looked
    ''' for among the form's controls, beside the box, and is Nothing if none was added.
    ''' </summary>
    Private Function Type(text As String) As ListBox
        _box.Text = text
        _box.SelectionStart = text.Length
        Raise(_box, "OnKeyUp", New KeyEventArgs(Keys.A))
        Return _box.Parent.Controls.OfType(Of ListBox)().SingleOrDefault()
    End Function

    Private Function Suggested(list As ListBox) As String()
        Return list.Items.Cast(Of EmailAddress)().Select(Function(x) x.EmailAddress).ToArray()
    End Function

    Private Sub Press(key As Keys)
        Raise(_box, "OnKeyDown", New KeyEventArgs(key))
    End Sub

    <Fact>
    Public Sub TypingShowsMatchingAddressesBelowTheBox()
        Using ShowOnForm(_box)
            Dim list As ListBox = Type("AL")
            Assert.True(list.Visible)
            Assert.Equal({"alice@example.com", "albert@example.com"}, Suggested(list))
            Assert.Equal(_box.Left, list.Left)
            Assert.Equal(_box.Bottom, list.Top)

            ' Only the part after the last semicolon is matched, and an address already in the
            ' text is not offered again.
            Assert.Equal({"albert@example.com"}, Suggested(Type("alice@example.com; al")))
            Assert.False(Type("alice@example.com; zz").Visible)
            Type("b")
            ' Typing b first makes the list visible, so this step shows that an empty last part
            ' hides it.
            Assert.False(Type("alice@example.com; ").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub EnterSemicolonOrAClickPutsTheHighlightedAddressInPlace()
        Using ShowOnForm(_box)
            Dim list As ListBox = Type("al")
            ' The first match starts highlighted, so Down moves to index 1, which is albert.
            Press(Keys.Down)
            Assert.Equal(1, list.SelectedIndex)
            Press(Keys.Up)
            Press(Keys.Down)
            Press(Keys.Enter)
            Assert.Equal("albert@example.com; ", _box.Text)
            Assert.False(list.Visible)

            Type("albert@example.com; b")
            Press(Keys.OemSemicolon)
            ' AppendText adds the semicolon that the key itself would type, and the expected text
            ' shows it does not end up doubled.
            _box.AppendText(";")
            Assert.Equal("albert@example.com; bob@example.com; ", _box.Text)

            Type("albert@example.com; bob@example.com; a")
            ' Albert and bob are already in the text, so alice is the only suggestion, and the
            ' click takes it.
            Raise(list, "OnClick", EventArgs.Empty)
            Assert.Equal("albert@example.com; bob@example.com; alice@example.com; ", _box.Text)
        End Using
    End Sub

    <Fact>
    Public Sub SelectedValuesAreTheTrimmedAddressesInTheText()
        ' Parts are split at semicolons and trimmed, and empty ones are dropped.
        _box.Text = " a@x.com ;; b@y.com; "
        Assert.Equal({"a@x.com", "b@y.com"}, _box.SelectedValues)
    End Sub
End Class
