Imports System.ComponentModel

''' <summary>
''' Text box for whole numbers with an optional leading sign, kept within MinimumValue and
''' MaximumValue.
''' </summary>
Public Class NumericOnlyTextBox
    Inherits TextBox

    ''' <summary>
    ''' Both limits default to 0, so unless they are set, any entry other than 0 is cleared or
    ''' replaced.
    ''' </summary>
    <CategoryAttribute("Behavior"),
    DescriptionAttribute("Maximum value allowed")>
    Public Property MaximumValue As Integer

    <CategoryAttribute("Behavior"),
    DescriptionAttribute("Minimum value allowed")>
    Public Property MinimumValue As Integer

    <CategoryAttribute("Behavior"),
    DescriptionAttribute("Replace out of range numbers with min or max values")>
    Public Property ReplaceOutOfRangeNumbersWithValidNumbers As Boolean


    ''' <summary>
    ''' Allow only numbers and format event.
    ''' </summary>
    ''' <param name="e"></param>
    Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)

        MyBase.OnKeyPress(e)
        Dim numberFormatInfo As Globalization.NumberFormatInfo = Globalization.CultureInfo.CurrentCulture.NumberFormat

        Dim keyInput As String = e.KeyChar.ToString()

        ' Characters 22 and 3 are Ctrl+V and Ctrl+C.
        If Char.IsDigit(keyInput, 0) Then
            ' Digits are OK
        ElseIf Me.SelectionStart = 0 AndAlso keyInput.Equals(numberFormatInfo.NegativeSign) Then
            ' Negative sign is OK and must be first
        ElseIf (e.KeyChar = Convert.ToChar(22) OrElse e.KeyChar = Convert.ToChar(3)) AndAlso (Control.ModifierKeys And Keys.Control) = Keys.Control Then
            'Let the edit control handle control-c, control-v
        ElseIf e.KeyChar = ControlChars.Back Then
            ' Let the edit control handle backspace
        Else
            ' Consume this invalid key and beep
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' 770 is WM_PASTE. Returning without calling MyBase drops the paste unless the clipboard text
    ''' alone parses as an Int32; a negative or "+" value is accepted only with the caret at the
    ''' start.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)

        ' Intercept Windows messages
        If m.Msg = 770 Then
            ' Intercept message when user Pastes data
            Dim clipboardText As String = Clipboard.GetText()
            If String.IsNullOrEmpty(clipboardText) Then
                Return
            ElseIf clipboardText.IndexOf("+"c) >= 0 AndAlso Me.SelectionStart <> 0 Then
                Return
            Else
                Dim pastedNumber As Integer
                If Not Int32.TryParse(clipboardText, pastedNumber) Then
                    Return
                ElseIf pastedNumber < 0 AndAlso Me.SelectionStart <> 0 Then
                    Return
                End If
            End If
        End If

        ' Pass Message to default handler
        Call MyBase.WndProc(m)
    End Sub

    Private Sub NumericOnlyTextBox_TextChanged(sender As Object, e As EventArgs) Handles Me.TextChanged, Me.LostFocus
        ' Compared as Double, so a lone "-" is not numeric and is left alone. Setting Text raises
        ' this event again, this time in range; with limits 1 and 100, "150" becomes "100" or
        ' empty. While the box has focus a number below the minimum may still be typed on, so
        ' with limits 10 and 100 "1" waits to become "15", and is judged when focus leaves.
        If IsNumeric(Me.Text) AndAlso CDbl(Me.Text) > Me.MaximumValue Then
            If Me.ReplaceOutOfRangeNumbersWithValidNumbers Then
                Me.Text = Me.MaximumValue.ToString
            Else
                Me.Text = String.Empty
            End If
        ElseIf IsNumeric(Me.Text) AndAlso CDbl(Me.Text) < Me.MinimumValue AndAlso Not Me.Focused Then
            If Me.ReplaceOutOfRangeNumbersWithValidNumbers Then
                Me.Text = Me.MinimumValue.ToString
            Else
                Me.Text = String.Empty
            End If
        End If

    End Sub
End Class
