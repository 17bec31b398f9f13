''' <summary>
''' Copies party fields into a CleanedUpParty and limits the party name to 70 characters.
''' </summary>
Public Class PartyTextCleaner
    Public Shared Function Clean(dirtyFields As List(Of DirtyFieldData)) As CleanedUpParty
        Dim party As New CleanedUpParty

        For Each datum In dirtyFields
            Select Case datum.FieldName
                Case "DocNumber"
                    party.DocNumber = datum.SingleValue
                Case "PartyName"
                    party.PartyName = datum.SingleValue
                Case "PartyType"
                    ' PartyType and SortOrder are converted to Integer, so a non-numeric value
                    ' throws.
                    party.PartyType = datum.SingleValue
                Case "SortOrder"
                    party.SortOrder = datum.SingleValue
            End Select
        Next

        ' The check runs after the loop, so the log line has the DocNumber in whatever order the
        ' fields arrive.
        If party.PartyName.Length > 70 Then
            frmMain.WriteLogEntry(party.DocNumber & "> truncating party name " & party.PartyName)
            party.PartyName = party.PartyName.Substring(0, 70)
        End If

        Return party
    End Function
End Class
