' A text box for typing several email addresses separated by semicolons, offering a drop-down of
' matching addresses from Values for the segment under the caret. Each KeyUp rebuilds the
' suggestions if the text has changed. Enter, Tab, ";" or a click on the list replaces that
' segment with the chosen address. The list box is created once, added to the parent the first
' time it is shown, and hidden rather than removed. _formerValue is reset after every insertion so
' the list does not reopen at once.
Imports System.ComponentModel
Imports System.Windows.Forms

Public Class MultiEmailAddressAutoComplete
    Inherits TextBox

    Private _listBox As ListBox
    Private _isAdded As Boolean
    Private _values() As Common.POCO.EmailAddress
    Public Property Values() As Common.POCO.EmailAddress()
        Get
            Return _values
        End Get
        Set(ByVal value() As Common.POCO.EmailAddress)
            _values = value
        End Set
    End Property

    Public ReadOnly Property SelectedValues() As List(Of String)
        Get
            ' Empty and blank entries are dropped, so "a@x; ; b@y; " yields two addresses.
            Return Text.Split({";"c}).Select(Function(s) s.Trim()).Where(Function(s) s <> "").ToList()
        End Get
    End Property

    ''' <summary>
    ''' Text as of the last suggestion rebuild; _UpdateListBox compares against it.
    ''' </summary>
    Private _formerValue As String = String.Empty

    Public Sub New()
        _InitializeComponent()
        ' The list starts hidden and has no parent until _ShowListBox runs.
        _ResetListBox()
        _listBox.BringToFront()
    End Sub

    Private Sub _InitializeComponent()
        _listBox = New ListBox()

        AddHandler _listBox.Click, New EventHandler(AddressOf _HandleListBoxClickEvent)
    End Sub

    Private Sub _InsertWord(ByVal newTag As String)
        Dim oldValues As String = Text
        Dim position As Integer = SelectionStart

        ' The segment starts after the last ";" before the caret. With "a@x; bo" and the caret at
        ' 7, LastIndexOf(";", 6) is 3, so leftIndex is 4; no ";" follows, so rightIndex is -1 and
        ' the text becomes "a@x; bob@y; " with the caret at 12.
        Dim leftIndex As Integer = oldValues.LastIndexOf(";"c, If(position < 1, 0, position - 1))
        leftIndex = If(leftIndex = -1, 0, leftIndex + 1)

        newTag = String.Format("{0}; ", newTag)
        Dim rightIndex As Integer = oldValues.IndexOf(";"c, position)

        Dim textThroughNewTag As String = (oldValues.Substring(0, leftIndex) & newTag).Trim().Replace("; ", ";").Replace(";", "; ")

        ' The segment's own ";" is replaced by the one in newTag, so no empty segment is left.
        Dim newValues As String = textThroughNewTag & If(rightIndex = -1, "", oldValues.Substring(rightIndex + 1).TrimStart())
        ' Re-trims and normalises every separator to exactly "; ".
        newValues = newValues.Trim().Replace("; ", ";").Replace(";", "; ")

        Text = newValues
        ' The caret goes just after the inserted address and its "; ".
        SelectionStart = textThroughNewTag.Length
    End Sub

    Private Function _GetWord() As String
        Dim oldValues As String = Text
        Dim position As Integer = SelectionStart

        Dim leftIndex As Integer = oldValues.LastIndexOf(";"c, If(position < 1, 0, position - 1))
        leftIndex = If(leftIndex = -1, 0, leftIndex + 1)

        ' Uses the same boundaries as _InsertWord, so the word that is shown matches the segment
        ' that gets replaced; with no ";" after the caret, the word runs to the end.
        Dim rightIndex As Integer = oldValues.IndexOf(";"c, position)
        rightIndex = If(rightIndex = -1, oldValues.Length, rightIndex)

        Dim length As Integer = If((rightIndex - leftIndex) < 0, 0, (rightIndex - leftIndex))

        Return oldValues.Substring(leftIndex, length).Trim()
    End Function

    Private Sub _ShowListBox()
        If Not _isAdded Then
            ' Positioned once, directly below the text box, when first added to the parent.
            Parent.Controls.Add(_listBox)
            _listBox.Left = Left
            _listBox.Top = Top + Height
            _listBox.BringToFront()
            _isAdded = True
        End If
        _listBox.Visible = True
    End Sub

    Private Sub _ResetListBox()
        _listBox.Visible = False
    End Sub

    Private Sub _UpdateListBox()
        Dim currentValue As String = Me.Text

        ' Arrow keys raise KeyUp without changing the text, so this check keeps the highlighted
        ' item from resetting to the first.
        If currentValue <> _formerValue Then
            _formerValue = currentValue

            Dim currentWord As String = _GetWord()

            If currentWord.Length > 0 Then
                ' Case-insensitive prefix match on the trimmed address, skipping addresses already
                ' in SelectedValues, so typing "BO" offers "bob@y" unless it is already entered.
                Dim candidates() As Common.POCO.EmailAddress = Array.FindAll(_values,
                                        Function(x) x.EmailAddress.Trim().StartsWith(currentWord, StringComparison.OrdinalIgnoreCase) _
                                            AndAlso Not Me.SelectedValues.Contains(x.EmailAddress.Trim(), StringComparer.OrdinalIgnoreCase))
                If candidates.Length > 0 Then
                    _ShowListBox()

                    _listBox.DataSource = candidates
                    _listBox.DisplayMember = "DisplayText"
                    _listBox.ValueMember = "EmailAddress"
                    _listBox.SelectedIndex = 0
                    ' Sized from zero: the height is the sum of the item heights, and the width is
                    ' the widest DisplayText measured with a trailing "_".
                    _listBox.Height = 0
                    _listBox.Width = 0
                    ' Keeps focus in the text box so KeyDown still handles the arrow and commit
                    ' keys.
                    Focus()
                    Using gr As Graphics = _listBox.CreateGraphics()

                        For i As Integer = 0 To _listBox.Items.Count - 1
                            _listBox.Height += _listBox.GetItemHeight(i)
                            ' if item width is larger than the current one
                            ' set it to the new max item width
                            ' GetItemRectangle does not work for me
                            ' we add a space at the end, just a bit margin
                            Dim itemWidth As Integer = CInt(gr.MeasureString(DirectCast(_listBox.Items(i), Common.POCO.EmailAddress).DisplayText & "_", _listBox.Font).Width)
                            _listBox.Width = If(_listBox.Width < itemWidth, itemWidth, _listBox.Width)
                        Next
                    End Using
                Else
                    _ResetListBox()
                End If
            Else
                _ResetListBox()
            End If
        End If
    End Sub

    Private Sub MultiEmailAddressAutoComplete_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyUp
        _UpdateListBox()
    End Sub

    Private Sub MultiEmailAddressAutoComplete_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        Dim item As Common.POCO.EmailAddress = TryCast(_listBox.SelectedItem, Common.POCO.EmailAddress)

        Select Case e.KeyCode
            ' Commits only while the list is visible with a selection; otherwise the key behaves
            ' normally.
            Case Keys.Return, Keys.Tab, Keys.OemSemicolon
                If _listBox.Visible AndAlso item IsNot Nothing Then
                    _InsertWord(item.EmailAddress)

                    _ResetListBox()

                    ' Matching _formerValue to the new text stops the next KeyUp from reopening
                    ' the list.
                    _formerValue = Text
                    e.Handled = True
                End If

            Case Keys.Up
                If _listBox.Visible Then
                    ' At the top or bottom of the list the key is left unhandled and goes to the
                    ' text box.
                    If _listBox.SelectedIndex > 0 Then
                        _listBox.SelectedIndex -= 1
                        e.Handled = True
                    End If
                End If
            Case Keys.Down
                If _listBox.Visible Then
                    If _listBox.SelectedIndex < _listBox.Items.Count - 1 Then
                        _listBox.SelectedIndex += 1
                        e.Handled = True
                    End If
                End If
        End Select
    End Sub

    Private Sub MultiEmailAddressAutoComplete_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress
        ' Enter and Tab characters never get into the text.
        If e.KeyChar = ControlChars.Cr Or e.KeyChar = vbTab Then
            e.Handled = True
        End If
    End Sub

    Private Sub MultiEmailAddressAutoComplete_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.TextChanged
        ' A ";" typed right after an insertion that already ends in "; " leaves "; ;". TrimEnd
        ' removes the trailing ";" and leaves "; ", and the caret is moved to the end.
        If Text.EndsWith("; ;") Then
            Text = Text.TrimEnd(";"c)
            SelectionStart = Text.Length + 2
        End If
    End Sub

    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        ' While suggestions are shown, Return, Tab and ";" count as input keys, so they reach
        ' KeyDown instead of moving focus or triggering form-level handling.
        If _listBox.Visible Then
            Select Case keyData
                Case Keys.Return, Keys.Tab, Keys.OemSemicolon
                    Return True
            End Select
        End If

        Return MyBase.IsInputKey(keyData)
    End Function

    Private Sub _HandleListBoxClickEvent(ByVal sender As Object, ByVal e As EventArgs)
        Dim senderListBox As ListBox = TryCast(sender, ListBox)
        Dim selectedItem As Common.POCO.EmailAddress = TryCast(senderListBox.SelectedItem, Common.POCO.EmailAddress)
        If senderListBox IsNot Nothing Then
            If _listBox.Visible AndAlso selectedItem IsNot Nothing Then
                _InsertWord(selectedItem.EmailAddress)

                _ResetListBox()
                ' Same reason as in KeyDown: the following KeyUp must not rebuild the list.
                _formerValue = Me.Text
            End If
        End If
    End Sub
End Class
