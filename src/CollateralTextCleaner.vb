Public Class CollateralTextCleaner
    ''' <summary>
    ''' Builds one collateral record from a document's fields. Unrecognised field names are ignored,
    ''' and an empty list returns an object with every property unset.
    ''' </summary>
    Public Shared Function Clean(dirtyFields As List(Of DirtyFieldData)) As CleanedUpCollateral
        Dim cleanCollateral As New CleanedUpCollateral
        Dim currDocNum As String = String.Empty

        ' If a field name repeats, the last value wins.
        For Each item In dirtyFields
            Select Case item.FieldName
                Case "DocNumber"
                    currDocNum = item.SingleValue
                Case "Year"
                    cleanCollateral.Yr = item.SingleValue
                Case "Make"
                    cleanCollateral.Make = item.SingleValue
                Case "VIN"
                    cleanCollateral.VIN = item.SingleValue
                Case "Notes"
                    cleanCollateral.Notes = item.SingleValue
            End Select
        Next

        Return cleanCollateral
    End Function
End Class
