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
                    Dim yr As String = item.SingleValue
                    cleanCollateral.Yr = yr
                Case "Make"
                    Dim make As String = item.SingleValue
                    cleanCollateral.Make = make
                Case "VIN"
                    Dim vin As String = item.SingleValue
                    cleanCollateral.VIN = vin
                Case "Notes"
                    Dim notes As String = item.SingleValue
                    cleanCollateral.Notes = notes
            End Select
        Next

        Return cleanCollateral
    End Function
End Class
