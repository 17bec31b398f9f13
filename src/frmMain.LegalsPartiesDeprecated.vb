Imports System.Data.OleDb
Imports System.Data.Odbc

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ' log file writer

    ''' <summary>
    ''' Reads CCA2CPP.txt and inserts into Legals with direct SQL, with no department filter.
    ''' </summary>
    Public Sub ConvertLegalsDeprecated(ByVal conSrc As System.Data.Odbc.OdbcConnection, ByVal conDest As System.Data.OleDb.OleDbConnection)

        Dim cmdSrc As New System.Data.Odbc.OdbcCommand
        Dim cmdTXSrc As New System.Data.Odbc.OdbcCommand
        Dim cmdDest As New OleDbCommand
        Dim daSrc As New System.Data.Odbc.OdbcDataAdapter
        Dim drSrc As System.Data.Odbc.OdbcDataReader
        Dim dtSrc As New DataTable
        cmdSrc.Connection = conSrc
        cmdTXSrc.Connection = conSrc
        cmdDest.Connection = conDest

        Dim strSQL As String
        Dim lngDocID As Integer, lngCityID As Integer, lngSubdivisionID As Integer, lngSort As Integer
        Dim strDocNumber As String, strLastDocNumber As String, strBlock As String, strLot As String, _
            strSubdivision As String, strNotes As String, strCode As String

        strSQL = "SELECT * FROM CCA2CPP.txt"
        cmdSrc.CommandText = strSQL
        daSrc.SelectCommand = cmdSrc
        daSrc.Fill(dtSrc)
        drSrc = cmdSrc.ExecuteReader()

        strLastDocNumber = String.Empty

        Do While drSrc.Read()

            If drSrc("Municipality Code") IsNot DBNull.Value Then
                strCode = drSrc("Municipality Code") & ""
            Else
                strCode = String.Empty
            End If

            strDocNumber = drSrc("Receiving Number") & ""
            strDocNumber = Trim(drSrc("Receiving Number")) & ""
            ' Numeric receiving numbers are normalized through Val, so "000123" becomes "123"
            ' before the document lookup.
            If IsNumeric(strDocNumber) Then
                strDocNumber = Val(strDocNumber & "").ToString
            End If

            ' get document and city id's
            lngDocID = modMain.GetDocID(conDest, strDocNumber)
            lngCityID = modMain.GetCityID(conDest, modMain.GetCityName(conSrc, strCode))

            If drSrc("Subdivision Code") IsNot DBNull.Value Then
                strCode = drSrc("Subdivision Code") & ""
            Else
                strCode = String.Empty
            End If
            strSubdivision = strCode

            lngSubdivisionID = modMain.GetSubID(conDest, strCode)

            If drSrc("Platted Comments") IsNot DBNull.Value Then
                strNotes = drSrc("Platted Comments") & String.Empty
            Else
                strNotes = String.Empty
            End If

            If drSrc("Seq Number") IsNot DBNull.Value Then
                lngSort = Val(drSrc("Seq Number") & String.Empty)
            Else
                lngSort = 0
            End If

            If drSrc("Block Number") IsNot DBNull.Value Then
                strBlock = Trim(drSrc("Block Number")) & ""
            Else
                strBlock = ""
            End If

            If drSrc("Lot Number") IsNot DBNull.Value Then
                strLot = Trim(drSrc("Lot Number")) & ""
            Else
                strLot = ""
            End If

            UpdateStatus("Converting Platted Legals for doc " & strDocNumber, False)

            ' A row is inserted only when its document exists and at least one legal field has
            ' text. A found document with all fields empty is skipped without a log entry.
            If (lngDocID > 0) And ((strBlock <> "") Or (strLot <> "") Or (strNotes <> "") Or (strSubdivision <> "")) Then
                strSQL = "INSERT INTO Legals (DocID, CityID, SubdivisionID, Lot, Block, Notes, Custom1, Sort) VALUES (" & _
                    lngDocID & ", " & lngCityID & ", " & lngSubdivisionID & ", '" & SqlSafe(strLot) & _
                    "', '" & SqlSafe(strBlock) & "', '" & SqlSafe(strNotes) & "', '" & SqlSafe(strSubdivision) & _
                    "', " & lngSort & ")"
                cmdDest.CommandText = strSQL

                cmdDest.ExecuteNonQuery()
            ElseIf lngDocID = 0 Then
                WriteLogEntry("> " & strDocNumber & " no document found.")
            End If

        Loop
        drSrc.Close()

        drSrc.Close()

        cmdSrc.Dispose()
        cmdTXSrc.Dispose()
        cmdDest.Dispose()
    End Sub

    ''' <summary>
    ''' Converts platted rows, then unplatted rows, into Legals for the selected department. Each
    ''' row becomes a list of named fields, is cleaned, and is stored through StoreLegal. Rows whose
    ''' document is not found in that department are logged instead of stored.
    ''' </summary>
    Public Sub ConvertLegals(ByVal conSrc As System.Data.Odbc.OdbcConnection, ByVal conDest As OleDbConnection)

        Dim cmdSrc As New OdbcCommand
        Dim cmdTXSrc As New OdbcCommand
        Dim cmdDest As New OleDbCommand
        Dim daSrc As New OdbcDataAdapter
        Dim drSrc As OdbcDataReader
        Dim dtSrc As New DataTable

        Dim lngNewDocID As Integer, lngDocID As Integer
        Dim lngSort As Integer = 0
        Dim lngPlattedSort As Integer
        Dim lngDepartmentID As Integer
        Dim strDocNumber As String
        Dim strLastDocNumber As String

        'set source connections
        cmdSrc.Connection = conSrc
        cmdTXSrc.Connection = conSrc
        cmdDest.Connection = conDest

        ' get destination department
        If cboDepartments.Text = "" Then
            MessageBox.Show("Please select a department from the list.", "No Department Selected")
            mWarning = True
            Return
        Else
            Dim strName As String = cboDepartments.Text
            lngDepartmentID = modMain.GetDepartmentID(conDest, strName)
        End If

        ' check selection range
        Dim lngReceivingStart As Integer = Val(txtReceiving.Text & String.Empty)
        Dim strSQL As String, strWhere As String = String.Empty
        If lngReceivingStart > 0 Then
            strWhere = " WHERE ReceivingNumber >= " & lngReceivingStart
        End If

        ' For example, 50 produces "SELECT TOP 50 * ...". Blank or 0 reads every row. Both this
        ' limit and the start filter apply only to the platted query.
        Dim lngRows As Integer = Val(txtRows.Text & String.Empty)
        Dim strTop As String = String.Empty
        If lngRows > 0 Then
            strTop = " TOP " & lngRows
        End If

        Dim result As CleanedUpLegal
        Dim fieldData As DirtyFieldData
        Dim fieldList As List(Of DirtyFieldData)
        Dim lngCityIDVal As Integer
        Dim lngSubIDVal As Integer

        ' plats
        strSQL = "SELECT" & strTop & " * FROM CCCCA2CPP_CCA2CPP.TXT" & strWhere & " ORDER BY [ReceivingNumber], [SeqNumber]"
        cmdSrc.CommandText = strSQL
        drSrc = cmdSrc.ExecuteReader()

        Dim strBlock As String, strLot As String, strSubdivision As String, strCity As String, _
            strNotes As String, strBlockLetter As String, strLotLetter As String

        Do While drSrc.Read()

            strSubdivision = String.Empty
            strCity = String.Empty
            strBlockLetter = String.Empty
            strSubdivision = String.Empty
            fieldList = New List(Of DirtyFieldData)

            ' get doc number and doc id
            If drSrc("ReceivingNumber") IsNot DBNull.Value Then
                strDocNumber = drSrc("ReceivingNumber").ToString()
            Else
                strDocNumber = "0"
            End If

            fieldData = New DirtyFieldData()
            With fieldData
                .DataType = ConvertedDataType.String
                .FieldName = "DocNumber"
                .SingleValue = strDocNumber
            End With
            fieldList.Add(fieldData)

            lngDocID = GetDocID(conDest, strDocNumber, lngDepartmentID)

            ' get new sort order
            If strDocNumber <> strLastDocNumber Then
                lngPlattedSort = 0
            End If
            lngPlattedSort = lngPlattedSort + 1
            fieldData = New DirtyFieldData()
            With fieldData
                .DataType = ConvertedDataType.Numeric
                .FieldName = "Sort"
                .SingleValue = lngPlattedSort
            End With
            fieldList.Add(fieldData)

            If drSrc("MunicipalityCode") IsNot DBNull.Value Then
                strCity = Trim(drSrc("MunicipalityCode"))
            Else
                strCity = String.Empty
            End If
            If Not String.IsNullOrEmpty(strCity) Then
                fieldData = New DirtyFieldData()
                With fieldData
                    .DataType = ConvertedDataType.String
                    .FieldName = "City"
                    .SingleValue = strCity
                End With
                fieldList.Add(fieldData)
            End If

            If drSrc("SubdivisionCode") IsNot DBNull.Value Then
                strSubdivision = Trim(drSrc("SubdivisionCode"))
            Else
                strSubdivision = String.Empty
            End If
            If Not String.IsNullOrEmpty(strSubdivision) Then
                fieldData = New DirtyFieldData()
                With fieldData
                    .DataType = ConvertedDataType.String
                    .FieldName = "Subdivision"
                    .SingleValue = strSubdivision
                End With
                fieldList.Add(fieldData)
            End If

            ' get block/lot data
            If drSrc("BlockNumber") IsNot DBNull.Value Then
                strBlock = Trim(drSrc("BlockNumber")) & ""
            Else
                strBlock = String.Empty
            End If
            If drSrc("BlockNumberLetter") IsNot DBNull.Value Then
                strBlockLetter = drSrc("BlockNumberLetter") & String.Empty
            Else
                strBlockLetter = String.Empty
            End If
            ' The entry is added only when a number or letter is present. Number and letter are
            ' joined with no separator, so "12" and "A" give "12A". Only the number is trimmed.
            If Not String.IsNullOrEmpty(strBlock) Or Not String.IsNullOrEmpty(strBlockLetter) Then
                fieldData = New DirtyFieldData()
                With fieldData
                    .DataType = ConvertedDataType.String
                    .FieldName = "Block"
                    .SingleValue = strBlock & strBlockLetter
                End With
                fieldList.Add(fieldData)
            End If

            If drSrc("LotNumber") IsNot DBNull.Value Then
                strLot = Trim(drSrc("LotNumber")) & ""
            Else
                strLot = String.Empty
            End If
            If drSrc("LotNumberLetter") IsNot DBNull.Value Then
                strLotLetter = drSrc("LotNumberLetter") & String.Empty
            Else
                strLotLetter = String.Empty
            End If
            If Not String.IsNullOrEmpty(strLot) Or Not String.IsNullOrEmpty(strLotLetter) Then
                fieldData = New DirtyFieldData()
                With fieldData
                    .DataType = ConvertedDataType.String
                    .FieldName = "Lot"
                    .SingleValue = strLot & strLotLetter
                End With
                fieldList.Add(fieldData)
            End If

            If drSrc("PlattedComments") IsNot DBNull.Value Then
                strNotes = drSrc("PlattedComments") & String.Empty
            Else
                strNotes = String.Empty
            End If
            ' Notes is always added, even when empty, while City, Subdivision, Block and Lot are
            ' added only when non-empty.
            fieldData = New DirtyFieldData()
            With fieldData
                .DataType = ConvertedDataType.String
                .FieldName = "Notes"
                .SingleValue = strNotes
            End With
            fieldList.Add(fieldData)

            ' clean up and correct any errors
            result = LegalTextCleaner.Clean(fieldList)

            ' Platted rows resolve city and subdivision by code. The unplatted loop uses the name
            ' lookups GetCityID and GetSubID, so keep the two paths distinct when editing either
            ' one.
            lngCityIDVal = modMain.GetCityIDByCode(conDest, result.CityName)
            lngSubIDVal = modMain.GetSubIDByCode(conDest, result.SubdivisionName)

            UpdateStatus("Converting platted legals for doc " & strDocNumber, False)

            Dim legal As New ConversionStorage.Domain.Legal
            With legal
                .DocID = lngDocID
                .CityID = lngCityIDVal
                .SubdivisionID = lngSubIDVal
                ' Each string defaults to empty so that no Nothing reaches StoreLegal.
                .Lot = If(result.Lot IsNot Nothing, result.Lot, String.Empty)
                .Block = If(result.Block IsNot Nothing, result.Block, String.Empty)
                .Twp = If(result.Twp IsNot Nothing, result.Twp, String.Empty)
                .Rge = If(result.Rge IsNot Nothing, result.Rge, String.Empty)
                .Sec = If(result.Sec IsNot Nothing, result.Sec, String.Empty)
                .Legal = If(result.Legal IsNot Nothing, result.Legal, String.Empty)
                .Notes = If(result.Notes IsNot Nothing, result.Notes, String.Empty)
                .Custom1 = If(result.Custom1 IsNot Nothing, result.Custom1, String.Empty)
                .Custom2 = If(result.Custom2 IsNot Nothing, result.Custom2, String.Empty)
                .Custom3 = If(result.Custom3 IsNot Nothing, result.Custom3, String.Empty)
                ' LegalSort is taken from the cleaned result, not from lngPlattedSort. The counter
                ' reaches the store only through the Sort field in fieldList.
                .LegalSort = result.Sort
                .SurveyName = String.Empty
            End With

            ' Store failures are logged and the loop moves on to the next row. The flush keeps the
            ' log current if the run is stopped partway.
            If lngDocID > 0 Then
                Try
                    ConversionStorage.DataController.Legals.StoreLegal(legal)
                Catch ex As Exception
                    WriteLogEntry(strDocNumber & "> exception occurred writing legal record: " & ex.Message)
                Finally
                    mLogWriter.Flush()
                End Try
            Else
                WriteLogEntry(strDocNumber & "> no Document found for legal entry")
            End If

            ' The previous receiving number is remembered so the next row can tell whether its
            ' document changed.
            strLastDocNumber = strDocNumber
        Loop
        drSrc.Close()

        ' unplatted
        strLastDocNumber = String.Empty
        ' This query has no TOP or WHERE, so it reads every unplatted row whatever the range boxes
        ' hold.
        strSQL = "SELECT * FROM CCCCA1CPP_CCA1CPP.TXT ORDER BY [ReceivingNumber], [SequenceNumber-Unplatted]"
        cmdSrc.CommandText = strSQL
        drSrc = cmdSrc.ExecuteReader()

        Dim strTwp As String, strRge As String, strSection As String, strQuarter As String
        Dim strComment As String

        Do While drSrc.Read()
            strTwp = String.Empty
            strRge = String.Empty
            strSection = String.Empty
            strComment = String.Empty
            fieldList = New List(Of DirtyFieldData)

            ' When ReceivingNumber is null, strDocNumber keeps the previous row's value.
            If drSrc("ReceivingNumber") IsNot DBNull.Value Then
                strDocNumber = Trim(drSrc("ReceivingNumber")) & String.Empty
            End If

            fieldData = New DirtyFieldData()
            With fieldData
                .DataType = ConvertedDataType.String
                .FieldName = "DocNumber"
                .SingleValue = strDocNumber
            End With
            fieldList.Add(fieldData)

            lngNewDocID = GetDocID(conDest, strDocNumber, lngDepartmentID)

            ' get new sort order
            If strDocNumber <> strLastDocNumber Then
                ' get last sort order for this document
                strSQL = "SELECT MAX(Sort) FROM Legals WHERE DocID = " & lngNewDocID
                cmdDest.CommandText = strSQL
                lngSort = Val(cmdDest.ExecuteScalar() & String.Empty)
            End If
            lngSort = lngSort + 1

            ' get field data
            If drSrc("Section") IsNot DBNull.Value Then
                strSection = Trim(drSrc("Section"))
            Else
                strSection = String.Empty
            End If
            ' Sec, Twp, Rge and Notes are always passed to the cleaner, empty or not.
            fieldData = New DirtyFieldData()
            With fieldData
                .DataType = ConvertedDataType.String
                .FieldName = "Sec"
                .SingleValue = strSection
            End With
            fieldList.Add(fieldData)

            If drSrc("Township") IsNot DBNull.Value Then
                strTwp = Trim(drSrc("Township"))
            Else
                strTwp = String.Empty
            End If
            ' The direction letter is appended untrimmed, so "12" and "N" give "12N". Range does
            ' the same with the W letter.
            If drSrc("North-LetterN") IsNot DBNull.Value Then
                strTwp &= drSrc("North-LetterN") & String.Empty
            End If

            fieldData = New DirtyFieldData()
            With fieldData
                .DataType = ConvertedDataType.String
                .FieldName = "Twp"
                .SingleValue = strTwp
            End With
            fieldList.Add(fieldData)

            If drSrc("Range") IsNot DBNull.Value Then
                strRge = Trim(drSrc("Range"))
            Else
                strRge = String.Empty
            End If
            If drSrc("West-LetterW") IsNot DBNull.Value Then
                strRge &= drSrc("West-LetterW") & String.Empty
            End If

            fieldData = New DirtyFieldData()
            With fieldData
                .DataType = ConvertedDataType.String
                .FieldName = "Rge"
                .SingleValue = strRge
            End With
            fieldList.Add(fieldData)

            If drSrc("Comments") IsNot DBNull.Value Then
                strComment = drSrc("Comments") & String.Empty
            Else
                strComment = String.Empty
            End If
            fieldData = New DirtyFieldData()
            With fieldData
                .DataType = ConvertedDataType.String
                .FieldName = "Notes"
                .SingleValue = strComment
            End With
            fieldList.Add(fieldData)

            If drSrc("QuarterDescription") IsNot DBNull.Value Then
                strQuarter = drSrc("QuarterDescription") & String.Empty
            Else
                strQuarter = String.Empty
            End If
            ' The quarter description goes to the cleaner as the Legal field only when present.
            If Not String.IsNullOrEmpty(strQuarter) Then
                fieldData = New DirtyFieldData()
                With fieldData
                    .DataType = ConvertedDataType.String
                    .FieldName = "Legal"
                    .SingleValue = strQuarter
                End With
                fieldList.Add(fieldData)
            End If

            ' clean up and correct any errors
            result = LegalTextCleaner.Clean(fieldList)

            lngCityIDVal = modMain.GetCityID(conDest, result.CityName)
            lngSubIDVal = modMain.GetSubID(conDest, result.SubdivisionName)

            UpdateStatus("Converting unplatted legals for doc " & strDocNumber, False)

            Dim legal As New ConversionStorage.Domain.Legal
            With legal
                .DocID = lngNewDocID
                .CityID = lngCityIDVal
                .SubdivisionID = lngSubIDVal
                .Lot = If(result.Lot IsNot Nothing, result.Lot, String.Empty)
                .Block = If(result.Block IsNot Nothing, result.Block, String.Empty)
                .Twp = If(result.Twp IsNot Nothing, result.Twp, String.Empty)
                .Rge = If(result.Rge IsNot Nothing, result.Rge, String.Empty)
                .Sec = If(result.Sec IsNot Nothing, result.Sec, String.Empty)
                .Legal = If(result.Legal IsNot Nothing, result.Legal, String.Empty)
                .Notes = If(result.Notes IsNot Nothing, result.Notes, String.Empty)
                .Custom1 = If(result.Custom1 IsNot Nothing, result.Custom1, String.Empty)
                .Custom2 = If(result.Custom2 IsNot Nothing, result.Custom2, String.Empty)
                .Custom3 = If(result.Custom3 IsNot Nothing, result.Custom3, String.Empty)
                ' Unplatted rows store the local counter directly, unlike the platted loop, which
                ' uses the cleaner's Sort.
                .LegalSort = lngSort
                .SurveyName = String.Empty
            End With

            If lngNewDocID > 0 Then
                Try
                    ' store legal
                    ConversionStorage.DataController.Legals.StoreLegal(legal)
                Catch ex As Exception
                    WriteLogEntry(strDocNumber & "> exception occurred writing legal record: " & ex.Message)
                Finally
                    mLogWriter.Flush()
                End Try
            Else
                WriteLogEntry(strDocNumber & "> no document found for legal entry")
            End If

            strLastDocNumber = strDocNumber

        Loop
        drSrc.Close()

        'cleanup
        cmdSrc.Dispose()
        cmdTXSrc.Dispose()
        cmdDest.Dispose()

    End Sub

    ''' <summary>
    ''' Grantors come from CCALCPP as PartyType 1 and grantees from CCAMCPP as PartyType 2. The
    ''' source sequence numbers become SortOrder.
    ''' </summary>
    Public Sub ConvertPartiesDeprecated(ByVal conSrc As System.Data.Odbc.OdbcConnection, ByVal conDest As System.Data.OleDb.OleDbConnection)

        ' select parties
        Dim cmdSrc As New System.Data.Odbc.OdbcCommand
        Dim cmdDest As New OleDbCommand
        Dim da As New System.Data.Odbc.OdbcDataAdapter
        Dim drSrc As System.Data.Odbc.OdbcDataReader
        Dim dt As New DataTable
        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest

        Dim strSQL As String
        Dim lngDocID As Integer, lngSort As Integer, lngPartyType As Integer
        Dim strDocNumber As String, strName As String, strSuffix As String

        strSQL = "SELECT * FROM CCALCPP.txt"
        cmdSrc.CommandText = strSQL
        drSrc = cmdSrc.ExecuteReader()

        Do While drSrc.Read()
            strDocNumber = Trim(drSrc("ReceivingNumber"))
            lngDocID = modMain.GetDocID(conDest, strDocNumber)
            ' An empty or non-numeric sequence gives SortOrder 0.
            lngSort = Val(drSrc("GrantorSequenceNumber") & "")
            lngPartyType = ConversionStorage.Domain.Enumerations.DocumentPartyType.firstPartyGrantors

            If drSrc("GrantorName-60") IsNot DBNull.Value Then
                strName = Trim(drSrc("GrantorName-60")) & ""
            Else
                strName = String.Empty
            End If
            If drSrc("NameSuffix") IsNot DBNull.Value Then
                strSuffix = drSrc("NameSuffix") & String.Empty
            Else
                strSuffix = String.Empty
            End If
            If Not String.IsNullOrEmpty(strSuffix) Then
                ' The suffix is joined with one space, so "SMITH" and "JR" give "SMITH JR". The
                ' length check below covers the joined text.
                strName = strName & " " & strSuffix
            End If
            ' The full name is logged before it is cut, so a 75-character name keeps only its
            ' first 70 characters in Parties.
            If strName.Length > 70 Then
                WriteLogEntry(strDocNumber & "> truncating grantor " & strName)
                strName = strName.Substring(0, 70)
            End If

            UpdateStatus("Converting party " & strName & " for doc " & strDocNumber, False)

            ' An empty name also falls to the else branch and is logged with the "no document
            ' found" message.
            If (lngDocID > 0) And (Not String.IsNullOrEmpty(strName)) Then
                strSQL = "INSERT INTO Parties (DocID, PartyName, PartyType, SortOrder) VALUES (" & _
                    lngDocID & ", '" & SqlSafe(strName) & "', " & lngPartyType & ", " & lngSort & ")"
                cmdDest.CommandText = strSQL

                Try
                    cmdDest.ExecuteNonQuery()
                Catch ex As Exception
                    WriteLogEntry("Exception occurred writing grantor " & strName & " for document " & strDocNumber & ": " & ex.Message)
                Finally
                    mLogWriter.Flush()
                End Try
            Else
                WriteLogEntry("DocNumber " & strDocNumber & " no document found for " & strName & ".")
            End If

        Loop
        drSrc.Close()

        strSQL = "SELECT * FROM CCAMCPP.txt"
        cmdSrc.CommandText = strSQL
        drSrc = cmdSrc.ExecuteReader()

        Do While drSrc.Read()
            strDocNumber = Trim(drSrc("ReceivingNumber"))
            lngDocID = GetDocID(conDest, strDocNumber)
            lngSort = Val(drSrc("GranteeSequenceNumber") & "")
            lngPartyType = ConversionStorage.Domain.Enumerations.DocumentPartyType.secondPartyGrantees
            If drSrc("GranteeName-60") IsNot DBNull.Value Then
                strName = Trim(drSrc("GranteeName-60")) & ""
            Else
                strName = String.Empty
            End If
            If drSrc("NameSuffix") IsNot DBNull.Value Then
                strSuffix = drSrc("NameSuffix") & String.Empty
            Else
                strSuffix = String.Empty
            End If
            If Not String.IsNullOrEmpty(strSuffix) Then
                strName = strName & " " & strSuffix
            End If
            ' Grantee names follow the same 70-character rule, with the full text logged first.
            If strName.Length > 70 Then
                WriteLogEntry(strDocNumber & "> truncating grantee " & strName)
                strName = strName.Substring(0, 70)
            End If

            UpdateStatus("Converting party " & strName & " for doc " & strDocNumber, False)

            If (lngDocID > 0) And (Not String.IsNullOrEmpty(strName)) Then
                strSQL = "INSERT INTO Parties (DocID, PartyName, PartyType, SortOrder) VALUES (" & _
                    lngDocID & ", '" & SqlSafe(strName) & "', " & lngPartyType & ", " & lngSort & ")"
                cmdDest.CommandText = strSQL

                Try
                    cmdDest.ExecuteNonQuery()
                Catch ex As Exception
                    WriteLogEntry("Exception occurred writing grantee " & strName & " for document " & strDocNumber & ": " & ex.Message)
                Finally
                    mLogWriter.Flush()
                End Try
            Else
                WriteLogEntry("DocNumber " & strDocNumber & " no document found for " & strName & ".")
            End If

        Loop
        drSrc.Close()

        cmdSrc.Dispose()
        cmdDest.Dispose()

    End Sub

End Class
