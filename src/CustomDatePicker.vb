' A date entry control: a text box for typed dates and shorthand, a picture box that toggles a
' drop-down calendar, and a separate time-of-day string kept beside the shown text. Typed input is
' normalized by SetDate, which expands keywords such as "T" or "EOM" and digit runs into short
' dates, then applies any "+n" or "-n" offset through DateMath. SetDate runs on Tab, Enter, Space
' and whenever the text box loses focus. The Date property joins the text with the stored time.
' The popup only exists after Load, so the key and click handlers that open it need Load to have
' run first.
Imports System.ComponentModel
Imports BrateNo.Common.Core.Extensions

Public Class CustomDatePicker
    Inherits System.Windows.Forms.UserControl
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Created in Load and shown or closed only through the handlers below; _showingPopup must be
    ''' updated with every Show or Close call, since the toggle logic reads it and not the popup
    ''' itself.
    ''' </summary>
    Protected WithEvents _popup As Popup
    Private _showingPopup As Boolean = False
    ''' <summary>
    ''' Built when the control is constructed, so it exists before Load hands it to the popup.
    ''' </summary>
    Public _calendarControl As New CalendarControl

    ''' <summary>
    ''' These events hide the inherited ones and are raised from the text box handlers with this
    ''' control as sender.
    ''' </summary>
    Public Shadows Event Leave(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Shadows Event KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    Public Shadows Event TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Time-of-day part of the value, as a long time string; the text box shows only the short date
    ''' unless AllowLongDate is set.
    ''' </summary>
    Public time As String = ""

    <DefaultValue("")> _
    <EditorBrowsable(EditorBrowsableState.Always)> _
    <Browsable(True)> _
    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    <Bindable(True)> _
    Public Overrides Property Text() As String
        Get
            Return Me.DateTextBox.Text
        End Get
        Set(ByVal value As String)
            ' An empty string clears both the text and the time. Input that is neither empty, a
            ' date nor the "<-auto->" marker falls through every branch and leaves the text
            ' unchanged.
            If value = "" Then
                Me.DateTextBox.Text = ""
                time = ""
            ElseIf IsDate(value) And value.Length >= 8 And value <> "01/01/0001" Then
                Dim tempDate As Date = CDate(value)
                ' A date past MaxDate is not clamped; the field is cleared instead.
                If MaxDate.HasValue AndAlso tempDate > MaxDate.Value Then
                    Me.DateTextBox.Text = ""
                    time = ""
                ElseIf Me.AllowLongDate Then
                    Me.DateTextBox.Text = value
                Else
                    Me.DateTextBox.Text = tempDate.ToShortDateString
                    ' The time of day is kept apart from the text.
                    Me.time = tempDate.ToLongTimeString
                End If
            ElseIf value = "<-auto->" Then
                Me.DateTextBox.Text = "<-auto->"
            End If
        End Set
    End Property

    <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    <Browsable(True)> _
    <EditorBrowsable(EditorBrowsableState.Always)> _
    Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            Me.DateTextBox.BackColor = value
            MyBase.BackColor = MyBase.BackColor
        End Set
    End Property

    <DefaultValue("")> _
   <EditorBrowsable(EditorBrowsableState.Always)> _
   <NotifyParentProperty(True)> _
   <Browsable(True)> _
   <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
   <Bindable(True)> _
    Public Property [Date]() As Nullable(Of Date)
        Get
            ' The text and the stored time are joined and parsed again; if that parse throws, the
            ' exception is swallowed and Nothing is returned.
            If IsDate(Text) Then
                Dim returnDate As Nullable(Of Date) = Nothing
                Try
                    returnDate = CDate(CDate(Text) & " " & time)
                Catch ex As Exception

                End Try
                Return returnDate
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Nullable(Of Date))
            ' A value equal to Nothing is Date.MinValue, so the minimum date is treated as no date
            ' and clears the field below.
            If IsDate(value) AndAlso value.ToString.Length >= 8 AndAlso value.Value <> Nothing Then
                If MaxDate.HasValue AndAlso value.Value > MaxDate.Value Then
                    Me.Text = ""
                    time = ""
                ElseIf Me.AllowLongDate Then
                    Me.Text = value.ToString
                Else
                    ' Assigning Text runs the Text setter, which resets time from the short date
                    ' string; time is set again on the next line with the real time of day, so
                    ' these two steps must stay in this order.
                    Me.Text = value.Value.ToShortDateString
                    Me.time = value.Value.ToLongTimeString
                End If
            ElseIf value Is Nothing OrElse value.Value = Nothing Then
                Me.Text = ""
                time = ""
            End If
        End Set
    End Property

    Public ReadOnly Property DateOnly() As Nullable(Of Date)
        Get
            If IsDate(Text) Then
                ' The stored time is ignored here; only the calendar day in the text is returned.
                Return CDate(Text).Date
            Else
                Return Nothing
            End If
        End Get
    End Property

    <DefaultValue(False)> _
  <EditorBrowsable(EditorBrowsableState.Always)> _
  <Browsable(True)> _
  <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
  <Bindable(False)> _
    Public Property AllowLongDate() As Boolean = False

    <EditorBrowsable(EditorBrowsableState.Always)> _
    <Browsable(True)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    <Bindable(False)> _
    Public Property MaxDate As Nullable(Of DateTime)

    <DefaultValue("")> _
  <EditorBrowsable(EditorBrowsableState.Always)> _
  <Browsable(True)> _
  <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
  <Bindable(False)> _
    Public Property DefaultDate As String

    <EditorBrowsable(EditorBrowsableState.Never)> _
    <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public ReadOnly Property HasDate() As Boolean
        Get
            Return IsDate(Me.DateTextBox.Text)
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Never)> _
    <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public ReadOnly Property TextLength() As String
        Get
            Return Me.DateTextBox.Text.Length
        End Get
    End Property


    Private Sub DateTextBox_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DateTextBox.Enter
        ' Focus on the inner text box is reported as focus on the whole control.
        Me.InvokeGotFocus(Me, e)
    End Sub

    Private Sub DateTextBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles DateTextBox.GotFocus
        Me.DateTextBox.SelectAll()
        Me.InvokeGotFocus(Me, e)
    End Sub

    Private Sub DateTextBox_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DateTextBox.KeyDown
        ' Tab, Enter and Space all normalize the typed text first, so the popup and any KeyDown
        ' listeners see the expanded date.
        If e.KeyCode = Windows.Forms.Keys.Tab Then
            Me.SetDate()

        ElseIf e.KeyCode = Windows.Forms.Keys.Enter Then
            ' Handled is decided before SetDate, so when the key is Enter on shorthand or invalid
            ' text the KeyDown event is not raised to listeners even after SetDate turns it into a
            ' date.
            e.Handled = Not IsDate(Me.DateTextBox.Text)
            Me.SetDate()
            Me.DateTextBox.SelectAll()

        ElseIf e.KeyCode = Windows.Forms.Keys.Space Then
            Me.SetDate()
            Me.DateTextBox.SelectAll()
            Me._popup.Show()
            Me._showingPopup = True
            Me._calendarControl.MainCalendar.Focus()
        End If
        If Not e.Handled Then RaiseEvent KeyDown(Me, e)
    End Sub

    ''' <summary>
    ''' Returns True only when shorthand or a digit run was turned into a date; empty text, the
    ''' "&lt;-auto-&gt;" marker, text that is already a date (only reformatted to a short date) and
    ''' input that cannot be read all return False.
    ''' </summary>
    Public Function SetDate() As Boolean
        If Me.DateTextBox.Text.Trim = "" Then
            Me.DateTextBox.Text = ""
            Return False
        ElseIf Me.DateTextBox.Text = "<-auto->" Then
            Return False
        ElseIf IsDate(Me.DateTextBox.Text) Then
            Me.DateTextBox.Text = CDate(Me.DateTextBox.Text).ToShortDateString
            Return False
        Else

            Dim tempText As String = Me.DateTextBox.Text
            ' A minus is looked for before a plus, and only the first occurrence of the chosen
            ' sign is used. For "SOM+2", index is 3, the keyword is "SOM" and the offset is "2"; a
            ' trailing sign as in "T-" leaves an empty offset, which DateMath ignores.
            Dim index As Integer = tempText.IndexOf("-")
            Dim myOperator As String = ""
            Dim dateOffset As String = ""
            Dim datePart As String = ""
            If index <> -1 Then
                myOperator = "-"
            Else
                index = tempText.IndexOf("+")
                If index <> -1 Then
                    myOperator = "+"
                End If
            End If

            If index <> -1 Then
                tempText = tempText.Substring(0, index)
                If Me.DateTextBox.Text.Length > index Then
                    dateOffset = Me.DateTextBox.Text.Substring(index + 1)
                Else
                    myOperator = ""
                End If
            End If

            ' datePart sets the unit of any offset: days for day keywords, weeks for SOW/EOW,
            ' months for SOM/EOM and years for SOY/EOY. Digit runs leave it empty, so "0315+2"
            ' ignores the "+2".
            Select Case tempText.ToUpper
                Case "T", "TODAY"
                    Me.DateTextBox.Text = Now.ToShortDateString
                    datePart = "D"
                Case "Y", "YESTERDAY"
                    Me.DateTextBox.Text = Now.AddDays(-1).ToShortDateString
                    datePart = "D"
                Case "SUN"
                    ' DayOfWeek counts from Sunday as 0, so each day keyword picks that day in the
                    ' current Sunday-to-Saturday week, which can fall before or after today. On a
                    ' Wednesday (3), "MON" adds 1 - 3 = -2 days and "FRI" adds +2.
                    Me.DateTextBox.Text = Now.AddDays(-Now.DayOfWeek).ToShortDateString
                    datePart = "D"
                Case "MON"
                    Me.DateTextBox.Text = Now.AddDays(1 - Now.DayOfWeek).ToShortDateString
                    datePart = "D"
                Case "TUE"
                    Me.DateTextBox.Text = Now.AddDays(2 - Now.DayOfWeek).ToShortDateString
                    datePart = "D"
                Case "WED"
                    Me.DateTextBox.Text = Now.AddDays(3 - Now.DayOfWeek).ToShortDateString
                    datePart = "D"
                Case "THU"
                    Me.DateTextBox.Text = Now.AddDays(4 - Now.DayOfWeek).ToShortDateString
                    datePart = "D"
                Case "FRI"
                    Me.DateTextBox.Text = Now.AddDays(5 - Now.DayOfWeek).ToShortDateString
                    datePart = "D"
                Case "SAT"
                    Me.DateTextBox.Text = Now.AddDays(6 - Now.DayOfWeek).ToShortDateString
                    datePart = "D"
                Case "SOY"
                    ' Built as month/day/year text and then handed to CDate in DateMath, so
                    ' reading it depends on the current culture's date order.
                    Me.DateTextBox.Text = "1/1/" & Now.Year.ToString
                    datePart = "Y"
                Case "EOY"
                    Me.DateTextBox.Text = "12/31/" & Now.Year.ToString
                    datePart = "Y"
                Case "SOW"
                    Me.DateTextBox.Text = Now.BeginningOfWeek.ToShortDateString
                    datePart = "W"
                Case "EOW"
                    Me.DateTextBox.Text = Now.EndOfWeek.ToShortDateString
                    datePart = "W"
                Case "SOM"
                    Me.DateTextBox.Text = Now.BeginningOfMonth.ToShortDateString
                    datePart = "M"
                Case "EOM"
                    Me.DateTextBox.Text = Now.EndOfMonth.ToShortDateString
                    datePart = "M"
                Case Else
                    ' Digit runs are read as month and day pairs: four digits take the current
                    ' year, six digits a two-digit year and eight digits a four-digit year. Any
                    ' other length leaves tempValue empty, which fails IsDate, clears the field
                    ' and beeps.
                    Dim tempValue As String = ""
                    If Len(tempText) = 4 Then
                        tempValue = Mid(tempText, 1, 2) + "/" + Mid(tempText, 3, 2) + "/" + Str(Year(Today))
                    ElseIf Len(tempText) = 6 Then
                        tempValue = Mid(tempText, 1, 2) + "/" + Mid(tempText, 3, 2) + "/" + Mid(tempText, 5, 2)
                    ElseIf Len(tempText) = 8 Then
                        tempValue = Mid(tempText, 1, 2) + "/" + Mid(tempText, 3, 2) + "/" + Mid(tempText, 5, 4)
                    End If
                    If IsDate(tempValue) Then
                        Me.DateTextBox.Text = CDate(tempValue).ToShortDateString
                    Else
                        Me.DateTextBox.Text = ""
                        Beep()
                    End If
            End Select

            ' An empty text box here means the input could not be read, so no offset is applied.
            If Not Me.DateTextBox.Text = "" Then
                Me.DateTextBox.Text = Me.DateMath(CDate(Me.DateTextBox.Text), myOperator, dateOffset, datePart)
                Return True
            Else
                Return False
            End If

        End If
    End Function

    ''' <summary>
    ''' Returns the date unchanged as a short date unless the offset is numeric, the operator is "+"
    ''' or "-" and a unit was chosen. The offset arrives as text and is used as a number through
    ''' implicit conversion.
    ''' </summary>
    Private Function DateMath(ByVal dateValue As DateTime, ByVal operatorType As String, ByVal dateOffset As String, ByVal datePart As String) As String
        If Not (IsNumeric(dateOffset) AndAlso IsDate(dateValue) AndAlso Not (operatorType <> "+" And operatorType <> "-")) OrElse datePart = "" Then
            Return dateValue.ToShortDateString
        Else
            If operatorType = "-" Then
                ' The sign is folded into the offset, so every unit below only adds.
                dateOffset = CInt(dateOffset) * -1
            End If

            Select Case datePart.ToUpper
                Case "D"
                    Return dateValue.AddDays(dateOffset).ToShortDateString
                Case "W"
                    Return dateValue.AddDays(dateOffset * 7).ToShortDateString
                Case "M"
                    ' On the last day of a month, stepping to the first of the next month, adding
                    ' months and stepping back one day keeps the result on a month end. From the
                    ' 30th of a 30-day month, "+1" gives the 31st of a 31-day month, where
                    ' AddMonths alone would give the 30th.
                    If dateValue.Day = DateTime.DaysInMonth(dateValue.Year, dateValue.Month) Then
                        Return dateValue.AddDays(1).AddMonths(dateOffset).AddDays(-1).ToShortDateString
                    Else
                        Return dateValue.AddMonths(dateOffset).ToShortDateString
                    End If
                Case "Y"
                    Return dateValue.AddYears(dateOffset).ToShortDateString
                Case Else
                    Return dateValue.AddDays(dateOffset).ToShortDateString
            End Select
        End If
    End Function

    Private Sub CheckDate()
        ' The popup is closed before the text is normalized, so a date chosen in the calendar is
        ' not left behind an open drop-down.
        If _showingPopup Then
            Me._popup.Close()
            Me._showingPopup = False
        End If
        Me.SetDate()
    End Sub

    Private Sub CalendarPictureBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CalendarPictureBox.Click
        ' The picture box toggles the drop-down; focus moves into the calendar so keyboard
        ' navigation works at once.
        If Me._showingPopup Then
            Me._popup.Close()
            Me._showingPopup = False
        Else
            Me._popup.Show()
            Me._showingPopup = True
            Me._calendarControl.MainCalendar.Focus()
        End If
    End Sub

    Private Sub ClosePopup()
        If Me._showingPopup Then
            Me._popup.Close()
            Me._showingPopup = False
            ' Closing from a calendar pick is reported as the control losing focus, with no event
            ' arguments.
            Me.InvokeLostFocus(Me, Nothing)
        End If
    End Sub

    Private Sub CustomDatePicker_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.EnabledChanged
        ' When enabled, the text box leaves 23 pixels on the right for the calendar icon; when
        ' disabled it fills the control and the icon is hidden.
        If Me.Enabled Then
            Me.DateTextBox.Dock = DockStyle.None
            Me.DateTextBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
            Me.DateTextBox.Size = New System.Drawing.Size(Me.Width - 23, 20)
        Else
            Me.DateTextBox.Anchor = AnchorStyles.None
            Me.DateTextBox.Dock = DockStyle.Fill
        End If
        Me.CalendarPictureBox.Visible = Me.Enabled
    End Sub

    Private Sub CustomDatePicker_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me._popup = New Popup(Me._calendarControl, Me.CalendarPictureBox)
        AddHandler Me._calendarControl.DateSelected, AddressOf Me.CalendarControl_DateSelected
        ' The default date is skipped with no parent, or when the hosting process is the Visual
        ' Studio designer (devenv), so design-time views keep an empty field.
        If Me.Parent Is Nothing Then Exit Sub
        Dim tempProcess As Process = Process.GetCurrentProcess
        Dim devFlag As Boolean = tempProcess.ProcessName = "devenv"
        tempProcess.Dispose()
        If devFlag Then Exit Sub
        ' DefaultDate goes through the Text setter, so only values that setter accepts reach the
        ' text box before SetDate normalizes it; an existing date is never overwritten.
        If Not Me.DefaultDate = "" And Not Me.Date.HasValue Then Me.Text = Me.DefaultDate : Me.SetDate()
    End Sub
    Private Sub PopupDown(ByVal Sender As Object, ByVal e As System.EventArgs) Handles _popup.DropDown

    End Sub

    Private Sub PopupClosed(ByVal Sender As Object, ByVal e As System.EventArgs) Handles _popup.DropDownClosed

    End Sub

    ''' <summary>
    ''' The text box is written directly, bypassing the Text setter, so MaxDate is not checked and
    ''' the stored time stays as it was; only the start date of the selection is used.
    ''' </summary>
    Private Sub CalendarControl_DateSelected(ByVal startDate As Date, ByVal endDate As Date)
        Me.DateTextBox.Text = startDate.ToShortDateString
        Me.ClosePopup()
        RaiseEvent TextChanged(Me, Nothing)
    End Sub

    Private Sub DateTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles DateTextBox.Leave
        ' The date is normalized before Leave is raised, so listeners read the expanded value.
        Me.CheckDate()
        RaiseEvent Leave(Me, e)
    End Sub

    Private Sub DateTextBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles DateTextBox.LostFocus
        ' Runs SetDate a second time after Leave; on text that is already a date this only
        ' reformats it.
        Me.CheckDate()
    End Sub

    Private Sub DateTextBox_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles DateTextBox.Resize
        ' The control's height follows the text box, and the icon is centered vertically; with a
        ' 20-pixel text box and a 16-pixel icon, Top becomes 2.
        Me.Height = Me.DateTextBox.Height
        If Me.Height > Me.CalendarPictureBox.Height Then
            Me.CalendarPictureBox.Top = Math.Floor((Me.DateTextBox.Height - Me.CalendarPictureBox.Height) / 2)
        Else
            Me.CalendarPictureBox.Top = 0
        End If
    End Sub

    Private Sub DateTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DateTextBox.TextChanged
        RaiseEvent TextChanged(Me, e)
        ' A property name of Nothing tells binding clients that every property may have changed,
        ' which covers Text, Date, DateOnly and HasDate together.
        NotifyPropertyChanged()
    End Sub

    Private Sub NotifyPropertyChanged(Optional ByVal propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Event PropertyChanged(ByVal sender As Object _
      , ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Repeats the enabled layout from EnabledChanged so the text box keeps its 23-pixel margin
    ''' after resizing; icon visibility is left as it is.
    ''' </summary>
    Private Sub CustomDatePicker_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If Me.Enabled Then
            Me.DateTextBox.Dock = DockStyle.None
            Me.DateTextBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
            Me.DateTextBox.Size = New System.Drawing.Size(Me.Width - 23, 20)
        Else
            Me.DateTextBox.Anchor = AnchorStyles.None
            Me.DateTextBox.Dock = DockStyle.Fill
        End If
    End Sub
End Class
