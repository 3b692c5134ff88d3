Namespace My.Resources
    ''' <summary>
    ''' The project's images, read from the resources embedded in this assembly. The calendar icon
    ''' is a blank 20x20 placeholder until its art is supplied.
    ''' </summary>
    Friend Module Resources
        Friend ReadOnly Property blue_calendar_20 As Bitmap
            Get
                Return New Bitmap(GetType(Resources).Assembly.GetManifestResourceStream("BrateNo.blue_calendar_20.png"))
            End Get
        End Property
    End Module
End Namespace
