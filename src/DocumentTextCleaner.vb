Public Class DocumentTextCleaner

    Public Shared Function Clean(ByVal dirtyFields As List(Of DirtyFieldData)) As CleanedUpDocument
        ' Log lines carry the last DocNumber seen so far. Fields listed before DocNumber log with
        ' an empty prefix.
        Dim docNumForApp As String
        Dim cleanedDocument As New CleanedUpDocument
        For Each df As DirtyFieldData In dirtyFields

            Select Case df.FieldName

                Case "DocNumber"
                    docNumForApp = df.SingleValue
                    cleanedDocument.DocNumber = docNumForApp

                Case "Instrument"
                    ' Concatenating with & turns a Nothing value into an empty string.
                    cleanedDocument.Instrument = df.SingleValue & String.Empty

                Case "DocumentDate"
                    If df.SingleValue Is Nothing Then
                    Else
                        Dim dString As String = df.SingleValue
                        ' A Nothing value leaves DocDate unset and writes no log entry. Years of
                        ' 1800 or earlier are rejected, so "12/31/1800" fails.
                        If (IsDate(dString)) AndAlso (Year(CDate(dString)) > 1800) Then
                            cleanedDocument.DocDate = CDate(df.SingleValue)
                        Else
                            frmMain.WriteLogEntry(docNumForApp & "> Invalid document date " & dString)
                            cleanedDocument.DocDate = Nothing
                        End If
                    End If

                Case "RecordDate"
                    Dim dString As String = df.SingleValue & String.Empty
                    If (IsDate(dString)) AndAlso Year(CDate(dString)) > 1800 Then
                        cleanedDocument.RecordDateTime = CDate(df.SingleValue)
                    Else
                        frmMain.WriteLogEntry(docNumForApp & "> Invalid record date " _
                            & dString & ". Defaulting to 1/1/1900.")
                        ' An invalid record date gets a default here, while an invalid document
                        ' date is left empty.
                        cleanedDocument.RecordDateTime = DateValue("1/1/1900")
                    End If

                Case "Consideration"
                    ' These conversions are unchecked. Text that does not convert raises an
                    ' exception out of Clean.
                    cleanedDocument.Consideration = CDec(df.SingleValue)

                Case "Notes"
                    cleanedDocument.Notes = df.SingleValue

                Case "ReturnDate"
                    cleanedDocument.ReturnDate = CDate(df.SingleValue)

                Case "UserID"
                    cleanedDocument.UserID = CInt(df.SingleValue)

            End Select

        Next

        Return cleanedDocument
    End Function


End Class
