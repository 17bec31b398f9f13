Public Class CleanedUpCollateral
    Public Property DocID As Integer
    ''' <summary>
    ''' Year is kept as text exactly as read, so blank or non-numeric values pass through.
    ''' </summary>
    Public Property Yr As String
    Public Property Make As String
    Public Property VIN As String
    Public Property Notes As String
End Class
