''' <summary>
''' Builds a CleanedUpReceipt from raw receipt fields. Each change is logged under the receipt
''' number.
''' </summary>
Public Class ReceiptTextCleaner
    Public Shared Function Clean(dirtyFields As List(Of DirtyFieldData)) As CleanedUpReceipt
        Dim receipt As New CleanedUpReceipt
        Dim docNumber As String = String.Empty
        Dim receiptNumber As String = String.Empty
        Dim time As String = String.Empty

        For Each datum In dirtyFields
            Select Case datum.FieldName
                Case "ReceiptNumber"
                    receiptNumber = datum.SingleValue
                    receipt.ReceiptNumber = receiptNumber
                Case "DocNumber"

                ' ReceiptTime must come before ReceiptDate in the list, because the date is joined
                ' with whatever time has been read so far.
                Case "ReceiptTime"
                    time = datum.SingleValue
                    ' The time is tested by attaching it to a fixed date. Text that cannot be read
                    ' becomes midnight.
                    If Not IsDate("1/1/2000 " & time) Then
                        time = "12:00:00 AM"
                    End If
                Case "ReceiptDate"
                    If datum.SingleValue IsNot Nothing Then
                        Dim dateAsTextToCheck As String = datum.SingleValue
                        ' Dates that cannot be read, or with a year of 1800 or earlier, are logged
                        ' and leave the receipt date as Nothing.
                        If IsDate(dateAsTextToCheck) AndAlso Year(CDate(dateAsTextToCheck)) > 1800 Then

                            ' For example, "3/4/2010" with "2:15 PM" gives 3/4/2010 2:15 PM,
                            ' parsed with the current culture.
                            receipt.ReceiptDateTime = CDate(datum.SingleValue & " " & time)
                        Else
                            frmMain.WriteLogEntry(receiptNumber & "> invalid receipt date " & dateAsTextToCheck)
                            receipt.ReceiptDateTime = Nothing
                        End If
                    End If
                Case "FileNo"
                    Dim fileNo As String = datum.SingleValue
                    ' A file number of "0" is stored as empty.
                    If fileNo = "0" Or fileNo = String.Empty Then
                        fileNo = String.Empty
                    End If
                    receipt.FileNo = fileNo
                Case "Instrument"

                Case "Creator"

                Case "CustomerName"
                    ' CustomerName and ReturnName are read without appending String.Empty, so they
                    ' must not be Nothing.
                    Dim customerName As String = datum.SingleValue
                    If customerName.Length > 50 Then
                        frmMain.WriteLogEntry(receiptNumber & "> truncating customer name " & customerName)
                        customerName = customerName.Substring(0, 50)
                    End If
                    receipt.ReceivedFrom = customerName
                Case "ReturnName"
                    Dim returnTo As String = datum.SingleValue
                    If returnTo.Length > 50 Then
                        frmMain.WriteLogEntry(receiptNumber & "> truncating return to name " & returnTo)
                        returnTo = returnTo.Substring(0, 50)
                    End If
                    receipt.ReturnedTo = returnTo
                Case "Grantor"
                    Dim grantor As String = datum.SingleValue & String.Empty
                    If grantor.Length > 70 Then
                        frmMain.WriteLogEntry(receiptNumber & "> truncating grantor " & grantor)
                        grantor = grantor.Substring(0, 70)
                    End If
                    receipt.Grantor = grantor
                Case "Grantee"
                    Dim grantee As String = datum.SingleValue & String.Empty
                    If grantee.Length > 70 Then
                        frmMain.WriteLogEntry(receiptNumber & "> truncating grantee " & grantee)
                        grantee = grantee.Substring(0, 70)
                    End If
                    receipt.Grantee = grantee
            End Select
        Next

        Return receipt
    End Function
End Class
