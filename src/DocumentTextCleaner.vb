Public Class DocumentTextCleaner

    Public Shared Function Clean(ByVal dirtyFields As List(Of DirtyFieldData)) As CleanedUpDocument
        ' Log lines carry the last DocNumber seen so far. Fields listed before DocNumber log with
        ' an empty prefix.
        Dim docNumForApp As String
        Dim dirtyDocument As New CleanedUpDocument
        For Each df As DirtyFieldData In dirtyFields

            Select Case df.FieldName

                Case "DocNumber"
                    docNumForApp = df.SingleValue
                    dirtyDocument.DocNumber = docNumForApp

                Case "Instrument"
                    Dim dString As String = df.SingleValue
                    ' Concatenating with & turns a Nothing value into an empty string.
                    dirtyDocument.Instrument = dString & String.Empty

                Case "DocumentDate"
                    If df.SingleValue Is Nothing Then
                    Else
                        Dim dString As String = df.SingleValue.ToString
                        ' A Nothing value leaves DocDate unset and writes no log entry. Years of
                        ' 1800 or earlier are rejected, so "12/31/1800" fails.
                        If (IsDate(dString)) AndAlso (Year(CDate(dString)) > 1800) Then
                            dirtyDocument.DocDate = CDate(df.SingleValue)
                        Else
                            frmMain.WriteLogEntry(docNumForApp & "> Invalid document date " & dString)
                            dirtyDocument.DocDate = Nothing
                        End If
                    End If

                Case "RecordDate"
                    Dim dString As String = df.SingleValue & String.Empty
                    If (IsDate(dString)) AndAlso Year(CDate(dString)) > 1800 Then
                        dirtyDocument.RecordDateTime = CDate(df.SingleValue)
                    Else
                        frmMain.WriteLogEntry(docNumForApp & "> Invalid record date " _
                            & dString & ". Defaulting to 1/1/1900.")
                        ' An invalid record date gets a default here, while an invalid document
                        ' date is left empty.
                        dirtyDocument.RecordDateTime = DateValue("1/1/1900")
                    End If

                Case "Consideration"
                    ' These conversions are unchecked. Text that does not convert raises an
                    ' exception out of Clean.
                    dirtyDocument.Consideration = CDec(df.SingleValue)

                Case "Notes"
                    dirtyDocument.Notes = df.SingleValue

                Case "ReturnDate"
                    dirtyDocument.ReturnDate = CDate(df.SingleValue)

                Case "UserID"
                    dirtyDocument.UserID = CInt(df.SingleValue)

            End Select

        Next

        Return dirtyDocument
    End Function


End Class
