Imports BrateNo.Common.POCO

''' <summary>
''' One form with each control of the library. The first argument, if given, is a PostgreSQL
''' connection string, and the clock then shows the server's time.
''' </summary>
Module Program
    ''' <summary>
    ''' With no argument, connection is empty, so the clock is built with its server flag off and
    ''' captioned Local time. Any argument turns the flag on and is also handed on as the connection
    ''' string.
    ''' </summary>
    Sub Main(args As String())
        ' Has to run before the first control is created, or those controls keep the unstyled
        ' look.
        Application.EnableVisualStyles()
        Dim connection As String = If(args.Length > 0, args(0), "")

        Dim form As New Form With {.Text = "BrateNo example", .ClientSize = New Size(440, 330)}
        ' Each caption sits at x 12, three pixels below its control's top at x 170, and the rows
        ' are 32 pixels apart.
        Dim datePicker As New CustomDatePicker With {.Location = New Point(170, 12)}
        ' With the replacing switch on, an entry above 100 becomes 100 and one below 1 becomes 1,
        ' instead of the box being cleared.
        Dim numberBox As New NumericOnlyTextBox With {.Location = New Point(170, 44), .Width = 150,
            .MinimumValue = 1, .MaximumValue = 100, .ReplaceOutOfRangeNumbersWithValidNumbers = True}
        Dim emailBox As New MultiEmailAddressAutoComplete With {.Location = New Point(170, 76), .Width = 250,
            .Values = {New EmailAddress With {.EmailAddress = "alice@example.com", .DisplayText = "Alice <alice@example.com>"},
                       New EmailAddress With {.EmailAddress = "albert@example.com", .DisplayText = "Albert <albert@example.com>"},
                       New EmailAddress With {.EmailAddress = "bob@example.com", .DisplayText = "Bob <bob@example.com>"}}}
        Dim clock As New DigitalClock(connection, connection <> "") With {.Location = New Point(20, 180)}

        form.Controls.AddRange({Label("Date (T, SOM+1, 1216…)", 15), datePicker,
                                Label("Number 1 to 100", 47), numberBox,
                                Label("E-mail addresses", 79), emailBox,
                                Label(If(connection = "", "Local time", "Server time"), 150), clock})
        Application.Run(form)
    End Sub

    Private Function Label(text As String, top As Integer) As Label
        Return New Label With {.Text = text, .Location = New Point(12, top), .AutoSize = True}
    End Function
End Module
