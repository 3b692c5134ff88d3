Namespace Common.POCO
    ''' <summary>
    ''' An address offered by MultiEmailAddressAutoComplete, with the text its suggestion list shows.
    ''' </summary>
    Public Class EmailAddress
        Public Property EmailAddress As String
        Public Property DisplayText As String
    End Class
End Namespace
