Public Class CleanedUpReceipt
    Public Property ID As Integer
    Public Property DocNumber As String
    Public Property ReceiptNumber As String
    Public Property ReceiptDate As String
    Public Property ReceiptTime As String
    Public Property Fees As Decimal
    Public Property ReceivedFrom As String
    Public Property ReturnedTo As String
    Public Property FileNo As String
    Public Property Creator As String
    Public Property InstType As String
    Public Property Grantor As String
    Public Property Grantee As String
    ''' <summary>
    ''' ReceiptDateTime is separate from the ReceiptDate and ReceiptTime text, and nothing here
    ''' keeps them in agreement.
    ''' </summary>
    Public Property ReceiptDateTime As Date?
End Class
