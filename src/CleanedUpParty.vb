Public Class CleanedUpParty
    ''' <summary>
    ''' Parties tie to their document by DocNumber text rather than a numeric ID.
    ''' </summary>
    Public Property DocNumber As String
    Public Property PartyName As String
    Public Property PartyType As Integer
    Public Property SortOrder As Integer
End Class
