''' <summary>
''' Copies the instrument name and code into a CleanedUpInstrument, cutting them to 50 and 15
''' characters. Field names not listed are ignored.
''' </summary>
Public Class InstrumentTextCleaner
    Public Shared Function Clean(dirtyFields As List(Of DirtyFieldData)) As CleanedUpInstrument
        Dim cleaned As New CleanedUpInstrument
        For Each datum In dirtyFields
            Select Case datum.FieldName
                Case "InstrumentName"
                    Dim instName As String = datum.SingleValue
                    If instName.Length > 50 Then
                        ' The log line holds the full value before it is cut.
                        frmMain.WriteLogEntry("Truncating Instrument name " & instName)
                        instName = instName.Substring(0, 50)
                    End If
                    cleaned.InstName = instName
                Case "InstrumentCode"
                    Dim instCode As String = datum.SingleValue
                    If instCode.Length > 15 Then
                        frmMain.WriteLogEntry("Truncating instrument code " & instCode)
                        instCode = instCode.Substring(0, 15)
                    End If
                    cleaned.InstCode = instCode
            End Select
        Next

        Return cleaned
    End Function

End Class
