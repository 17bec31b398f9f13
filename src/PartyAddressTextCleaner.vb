''' <summary>
''' Returns a new CleanedUpPartyAddress. The listed field names are matched, but none of their
''' values is copied.
''' </summary>
Public Class PartyAddressTextCleaner
    Public Shared Function Clean(dirtyFields As List(Of DirtyFieldData)) As CleanedUpPartyAddress
        Dim cleanedUp As New CleanedUpPartyAddress

        For Each datum In dirtyFields
            Select Case datum.FieldName
                Case "PartyID"

                Case "Address1"

                Case "Address2"

                Case "City"

                Case "State"

                Case "Zip"

                Case "CityStateZip"
            End Select
        Next

        Return cleanedUp
    End Function
End Class
