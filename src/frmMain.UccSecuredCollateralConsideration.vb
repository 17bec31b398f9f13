Imports System.IO
Imports System.Text
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports ConversionStorage
Imports ConversionStorage.Domain
Imports ConversionStorage.DataController

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private mStartTime As DateTime

    ''' <summary>
    ''' Each UCADCPP row yields one secured party, stored against its document, followed by an
    ''' optional address row linked through the PartyID read back after the store.
    ''' </summary>
    Public Sub ConvertUCCSecured(ByVal conSrc As Odbc.OdbcConnection, ByVal conDest As OleDb.OleDbConnection)

        Dim CmdSrc As New System.Data.Odbc.OdbcCommand
        Dim CmdDest As New System.Data.OleDb.OleDbCommand
        Dim da As New Odbc.OdbcDataAdapter
        Dim rsSrc As Odbc.OdbcDataReader
        Dim dt As New DataTable
        Dim strSQL As String
        Dim address1 As String
        Dim address2 As String
        Dim address3 As String
        Dim zipcode As String
        Dim seq As Integer
        Dim DocID As Integer
        Dim PartyID As Integer
        Dim vCityStateZip As String
        Dim vState As String
        Dim vCity As String
        Dim vWord As String

        CmdSrc.Connection = conSrc
        CmdDest.Connection = conDest
        mWarning = False

        ' verify department selection
        If cboDepartments.Text = "" Then
            MessageBox.Show("Please select a department from the list.", "No Department Selected")
            mWarning = True
            Exit Sub
        End If

        ' get DeptID for selected department
        Dim strDeptName As String = cboDepartments.Text
        ' Every document lookup below is given this DeptID.
        Dim DeptID As Integer = modMain.GetDepartmentID(conDest, strDeptName)

        ' Val of empty or non-numeric text is 0, which means no WHERE clause and the whole table
        ' is read. "1200abc" gives 1200.
        Dim intReceivingNum As Integer = Val(txtReceiving.Text & String.Empty)
        Dim strRecNumWhere As String = String.Empty
        If intReceivingNum > 0 Then strRecNumWhere = " WHERE ReceivingNumber >= " & intReceivingNum
        ' Combined with the >= filter, the ordering lets a run restart from a given receiving
        ' number.
        strSQL = "SELECT * FROM UCADCPP_UCADCPP.TXT" & strRecNumWhere & " ORDER BY ReceivingNumber"
        CmdSrc.CommandText = strSQL
        rsSrc = CmdSrc.ExecuteReader
        Do While rsSrc.Read()
            ' for each secured party in list (could be multiple), write record to Parties
            ' then write an associated address record to PartyAddr

            Dim strDocNumber As String = String.Empty
            Dim securedPartyName As String = String.Empty
            Dim colDirty As New List(Of DirtyFieldData)

            ' A row with a null ReceivingNumber finds no document, not the previous row's.
            DocID = 0
            If rsSrc.Item("ReceivingNumber") IsNot System.Convert.DBNull Then
                strDocNumber = Trim(CStr(rsSrc.Item("ReceivingNumber"))) & String.Empty
                DocID = modMain.GetDocID(conDest, strDocNumber, DeptID)

                Dim dirty As New DirtyFieldData
                dirty.DataType = ConvertedDataType.String
                dirty.FieldName = "DocNumber"
                dirty.SingleValue = strDocNumber
                colDirty.Add(dirty)
            End If

            If rsSrc.Item("SecuredPartyName") IsNot System.Convert.DBNull Then
                securedPartyName = Trim(CStr(rsSrc.Item("SecuredPartyName"))) & String.Empty
            Else
                securedPartyName = String.Empty
            End If

            Dim dirtyPartyName As New DirtyFieldData
            dirtyPartyName.DataType = ConvertedDataType.String
            dirtyPartyName.FieldName = "PartyName"
            dirtyPartyName.SingleValue = securedPartyName
            colDirty.Add(dirtyPartyName)

            If rsSrc.Item("SeqNumber") IsNot System.Convert.DBNull Then
                seq = Val(rsSrc.Item("SeqNumber") & String.Empty)
            Else
                seq = 0
            End If

            Dim dirtySortOrder As New DirtyFieldData
            dirtySortOrder.DataType = ConvertedDataType.Numeric
            dirtySortOrder.FieldName = "SortOrder"
            dirtySortOrder.SingleValue = seq
            colDirty.Add(dirtySortOrder)

            Dim dirtyPartyType As New DirtyFieldData
            dirtyPartyType.DataType = ConvertedDataType.Numeric
            dirtyPartyType.FieldName = "PartyType"
            ' The PartyID lookup below filters on PartyType = 1, so these two values must stay in
            ' step.
            dirtyPartyType.SingleValue = 1
            colDirty.Add(dirtyPartyType)

            Dim cleaned As CleanedUpParty = PartyTextCleaner.Clean(colDirty)

            Dim securedParty As New Domain.Party
            securedParty.DocumentID = DocID
            securedParty.PartyName = cleaned.PartyName
            securedParty.PartyType = cleaned.PartyType
            securedParty.SortOrder = cleaned.SortOrder

            UpdateStatus("Converting Secured Party " + securedPartyName, False)
            ' DocID 0 means no document was found. The party is not stored, but the PartyID lookup
            ' still runs and then finds nothing.
            If DocID > 0 Then
                Try
                    DataController.Parties.StoreParty(securedParty)
                Catch ex As Exception
                    WriteLogEntry(strDocNumber + "> exception occurred writing secured party record: " + ex.Message)
                Finally
                    ' Flushing here keeps each entry on disk even if a later row stops the run.
                    mLogWriter.Flush()
                End Try
            Else
                WriteLogEntry(strDocNumber + "> no document found for secured party " + securedParty.PartyName)
            End If

            ' The lookup matches on the raw seq rather than cleaned.SortOrder, so it finds the
            ' stored party only while the cleaner leaves SortOrder unchanged. If several rows
            ' match, ExecuteScalar returns the first row's PartyID.
            strSQL = "SELECT PartyID FROM Parties WHERE DocID = " & DocID & _
              " AND PartyType = 1 AND SortOrder = " & seq
            CmdDest.CommandText = strSQL
            ' With no matching row ExecuteScalar returns Nothing. Appending String.Empty turns
            ' that into "", and Val gives 0, so the address write below is skipped.
            PartyID = Val(CmdDest.ExecuteScalar & String.Empty)

            address1 = String.Empty
            address2 = String.Empty
            address3 = String.Empty
            zipcode = String.Empty
            vCity = String.Empty
            vState = String.Empty
            vCityStateZip = String.Empty
            vWord = String.Empty

            If rsSrc.Item("Address1") IsNot DBNull.Value Then
                address1 = Trim(CStr(rsSrc.Item("Address1"))) & String.Empty
            End If
            If rsSrc.Item("Address2") IsNot DBNull.Value Then
                address2 = Trim(CStr(rsSrc.Item("Address2"))) & String.Empty
            End If
            If rsSrc.Item("Address3") IsNot DBNull.Value Then
                address3 = Trim(CStr(rsSrc.Item("Address3"))) & String.Empty
            End If
            If rsSrc.Item("ZipCode") IsNot System.Convert.DBNull Then
                zipcode = Trim(CStr(rsSrc.Item("ZipCode"))) & String.Empty
            Else
                zipcode = String.Empty
            End If

            ' The address is processed only if at least one of the four fields has text.
            If Not (String.IsNullOrEmpty(address1) And _
                    String.IsNullOrEmpty(address2) And _
                    String.IsNullOrEmpty(address3) And _
                    String.IsNullOrEmpty(zipcode)) Then

                ' With no ZipCode column value, zip, state and city are parsed from the last
                ' address line (Address3, else Address2). For example, "SPRINGFIELD, IL 62701"
                ' gives zip 62701, then state IL, then city SPRINGFIELD once the trailing comma is
                ' dropped.
                If String.IsNullOrEmpty(zipcode) Then
                    If String.IsNullOrEmpty(address3) Then
                        vCityStateZip = address2
                    Else
                        vCityStateZip = address3
                    End If
                    If vCityStateZip.Contains(" ") Then
                        vWord = Strings.Right(vCityStateZip, vCityStateZip.Length - (vCityStateZip.LastIndexOf(" ") + 1))
                    End If
                    ' A 5- or 10-character last word, such as "62701" or "62701-1234", counts as a
                    ' zip when its first five characters are numeric.
                    If (vWord.Length = 5 Or vWord.Length = 10) And IsNumeric(Strings.Left(vWord, 5)) Then
                        zipcode = vWord
                    Else
                        zipcode = String.Empty
                        ' A last word that is not zip-shaped is taken as the state, so
                        ' "SPRINGFIELD IL" yields state IL and no zip. With no space in the line
                        ' the word is empty and the state stays empty.
                        vState = vWord.ToUpper
                    End If
                    vCityStateZip = Trim(vCityStateZip.Substring(0, vCityStateZip.Length - vWord.Length))
                    vWord = String.Empty
                    ' The word before the last is examined only when no state has been found yet.
                    If String.IsNullOrEmpty(vState) Then
                        If vCityStateZip.Contains(" ") Then vWord = Strings.Right(vCityStateZip, vCityStateZip.Length - (vCityStateZip.LastIndexOf(" ") + 1))
                    End If
                    If String.IsNullOrEmpty(vState) And vWord.Length = 2 Then
                        vState = vWord.ToUpper
                    ElseIf Not String.IsNullOrEmpty(vState) Then
                        ' The state was already taken from the last word.
                    ElseIf String.IsNullOrEmpty(vWord) Then
                        WriteLogEntry(strDocNumber & "> no correct state listing for secured party address.")
                    Else
                        WriteLogEntry(strDocNumber & "> Invalid state format for secured party address.")
                    End If
                    ' Whatever word was examined is removed, including one logged as an invalid
                    ' state, so it does not end up in the city.
                    vCityStateZip = Trim(vCityStateZip.Substring(0, vCityStateZip.Length - vWord.Length))
                    vWord = String.Empty
                    If Not String.IsNullOrEmpty(vCityStateZip) Then
                        vCity = Trim(vCityStateZip)
                    Else
                        vCity = String.Empty
                    End If
                    If vCity.EndsWith(",") Then vCity = vCity.Substring(0, vCity.Length - 1)
                Else
                    If String.IsNullOrEmpty(address3) Then
                        vCityStateZip = address2
                    Else
                        vCityStateZip = address3
                    End If
                    If vCityStateZip.Contains(" ") Then
                        vWord = Strings.Right(vCityStateZip, vCityStateZip.Length - (vCityStateZip.LastIndexOf(" ") + 1))
                    End If
                    ' With ZipCode present, a zip-shaped last word is dropped from the city text
                    ' and the column value is kept. Any other last word is taken as the state.
                    If vWord.Length = 5 Or vWord.Length = 10 And IsNumeric(Strings.Left(vWord, 5)) Then
                    Else
                        vState = vWord.ToUpper
                    End If
                    vCityStateZip = Trim(vCityStateZip.Substring(0, vCityStateZip.Length - vWord.Length))
                    vWord = String.Empty
                    If String.IsNullOrEmpty(vState) Then
                        If vCityStateZip.Contains(" ") Then vWord = Strings.Right(vCityStateZip, vCityStateZip.Length - (vCityStateZip.LastIndexOf(" ") + 1))
                    End If
                    If String.IsNullOrEmpty(vState) And vWord.Length = 2 Then
                        vState = vWord.ToUpper
                    ElseIf Not String.IsNullOrEmpty(vState) Then
                        ' The state was already taken from the last word.
                    ElseIf String.IsNullOrEmpty(vWord) Then
                        WriteLogEntry(strDocNumber & "> no correct state listing for secured party address.")
                    Else
                        WriteLogEntry(strDocNumber & "> Invalid state format for secured party address.")
                    End If
                    vCityStateZip = Trim(vCityStateZip.Substring(0, vCityStateZip.Length - vWord.Length))
                    vWord = String.Empty
                    If Not String.IsNullOrEmpty(vCityStateZip) Then
                        vCity = Trim(vCityStateZip)
                    Else
                        vCity = String.Empty
                    End If
                    If vCity.EndsWith(",") Then vCity = vCity.Substring(0, vCity.Length - 1)

                End If

                ' The zip lookup fills state and city only where parsing left them empty.
                If Not String.IsNullOrEmpty(zipcode) And String.IsNullOrEmpty(vState) Then vState = modMain.GetStateFromZip(conDest, zipcode)
                If Not String.IsNullOrEmpty(zipcode) And String.IsNullOrEmpty(vCity) Then vCity = modMain.GetCityFromZip(conDest, zipcode)

                Dim address As New Domain.PartyAddress
                address.PartyID = PartyID
                address.Address1 = address1
                ' Address2 is stored as read, even when city and state were parsed out of it.
                address.Address2 = address2
                address.City = vCity
                address.State = vState
                address.Zip = zipcode

                ' A party that was not found gets no address and no log entry.
                If PartyID > 0 Then
                    Try
                        PartyAddresses.StorePartyAddress(address)
                    Catch ex As Exception
                        WriteLogEntry(strDocNumber + "> exception occurred writing secured party address.")
                    Finally
                        mLogWriter.Flush()
                    End Try
                End If
            End If
        Loop


        ' Only the reader and the commands are released here. Both connections stay open for the
        ' caller.
        rsSrc.Close()
        CmdDest.Dispose()
        CmdSrc.Dispose()

    End Sub

    ''' <summary>
    ''' Two passes run here: vehicle collateral from UCAICPP, then free-text collateral from
    ''' UCACCPP, combined into one record per document.
    ''' </summary>
    Public Sub ConvertUccCollateral(ByVal conSrc As Odbc.OdbcConnection, ByVal conDest As OleDb.OleDbConnection)
        Dim CmdSrc As New System.Data.Odbc.OdbcCommand
        Dim CmdDest As New System.Data.OleDb.OleDbCommand
        Dim da As New Odbc.OdbcDataAdapter
        Dim rsSrc As Odbc.OdbcDataReader
        Dim dt As New DataTable
        Dim docID As Integer
        Dim vDocNumber As String
        Dim strSQL As String
        Dim vModel As String
        Dim vNotes As String
        Dim vPrevRecNum As String

        CmdSrc.Connection = conSrc
        CmdDest.Connection = conDest

        mWarning = False

        ' verify department selection
        If cboDepartments.Text = "" Then
            MessageBox.Show("Please select a department from the list.", "No Department Selected")
            mWarning = True
            Exit Sub
        End If

        ' get DeptID for selected department
        Dim strDeptName As String = cboDepartments.Text
        Dim DeptID As Integer = modMain.GetDepartmentID(conDest, strDeptName)

        ' The starting receiving number limits both this pass and the additional-collateral
        ' query below.
        Dim intReceivingNum As Integer = Val(txtReceiving.Text & String.Empty)
        Dim strRecNumWhere As String = String.Empty
        If intReceivingNum > 0 Then strRecNumWhere = " WHERE ReceivingNumber >= " & intReceivingNum
        strSQL = "SELECT * FROM UCAICPP_UCAICPP.TXT" & strRecNumWhere & " ORDER BY ReceivingNumber"
        CmdSrc.CommandText = strSQL
        rsSrc = CmdSrc.ExecuteReader
        Dim cleaned As CleanedUpCollateral
        Dim collateral As ConversionStorage.Domain.Collateral
        Do While rsSrc.Read()
            vDocNumber = String.Empty
            Dim colDirty As New List(Of DirtyFieldData)

            If Not rsSrc.Item("ReceivingNumber") Is System.Convert.DBNull Then
                vDocNumber = Trim(CStr(rsSrc.Item("ReceivingNumber"))) & String.Empty

                Dim dirtyDocNumber As New DirtyFieldData
                dirtyDocNumber.DataType = ConvertedDataType.String
                dirtyDocNumber.FieldName = "DocNumber"
                dirtyDocNumber.SingleValue = vDocNumber
                colDirty.Add(dirtyDocNumber)
            End If

            Dim sYear As String = String.Empty
            If rsSrc.Item("VehicleYear") IsNot System.Convert.DBNull Then
                sYear = Trim(CStr(rsSrc.Item("VehicleYear"))) & String.Empty

                Dim dirtyYear As New DirtyFieldData
                dirtyYear.DataType = ConvertedDataType.String
                dirtyYear.FieldName = "Year"
                dirtyYear.SingleValue = sYear
                colDirty.Add(dirtyYear)
            End If

            Dim vMake As String = String.Empty
            If rsSrc.Item("VehicleMake") IsNot System.Convert.DBNull Then
                vMake = Trim(CStr(rsSrc.Item("VehicleMake"))) & String.Empty

                Dim dirtyMake As New DirtyFieldData
                dirtyMake.DataType = ConvertedDataType.String
                dirtyMake.FieldName = "Make"
                dirtyMake.SingleValue = vMake
                colDirty.Add(dirtyMake)
            End If

            Dim sVIN As String = String.Empty
            If rsSrc.Item("VIN") IsNot System.Convert.DBNull Then
                sVIN = Trim(CStr(rsSrc.Item("VIN"))) & String.Empty

                Dim dirtyVIN As New DirtyFieldData
                dirtyVIN.DataType = ConvertedDataType.String
                dirtyVIN.FieldName = "VIN"
                dirtyVIN.SingleValue = sVIN
                colDirty.Add(dirtyVIN)
            End If

            ' vNotes is cleared for every row, so the model always takes the first branch. A Notes
            ' field is added even when there is no model.
            vNotes = String.Empty
            If Not IsDBNull(rsSrc.Item("VehicleModel")) Then
                vModel = Trim(CStr(rsSrc.Item("VehicleModel")))
                If String.IsNullOrEmpty(vNotes) Then
                    vNotes = vNotes & "Model: " & vModel
                Else
                    vNotes = vNotes & Environment.NewLine
                    vNotes = vNotes & "Model: " & vModel
                End If
            End If

            Dim dirtyNotes As New DirtyFieldData
            dirtyNotes.DataType = ConvertedDataType.String
            dirtyNotes.FieldName = "Notes"
            dirtyNotes.SingleValue = vNotes
            colDirty.Add(dirtyNotes)

            cleaned = CollateralTextCleaner.Clean(colDirty)

            UpdateStatus("Converting vehicle collateral for doc " + vDocNumber, False)
            docID = modMain.GetDocID(conDest, vDocNumber, DeptID)
            vNotes = cleaned.Notes & String.Empty

            collateral = New Domain.Collateral
            collateral.DocID = docID
            collateral.Yr = cleaned.Yr
            collateral.Make = cleaned.Make
            collateral.VIN = cleaned.VIN
            collateral.Notes = vNotes

            Try
                DataController.Collaterals.StoreCollateral(collateral)
            Catch ex As Exception
                WriteLogEntry("Exception occurred writing collateral record for doc " + vDocNumber + ": " + ex.Message)
            End Try
        Loop
        rsSrc.Close()

        Dim vDesc As String

        ' additional collateral
        strSQL = "SELECT * FROM UCACCPP_UCACCPP.TXT" & strRecNumWhere & " ORDER BY ReceivingNumber, SeqNumber"
        CmdSrc.CommandText = strSQL
        da.SelectCommand = CmdSrc
        da.Fill(dt)
        rsSrc = CmdSrc.ExecuteReader
        vDocNumber = String.Empty
        vPrevRecNum = String.Empty
        ' Rows arrive ordered by ReceivingNumber, then SeqNumber, so each document's notes are
        ' contiguous and are joined with newlines in sequence order. A group is written when the
        ' receiving number changes. For example, rows (100,1,A), (100,2,B), (101,1,C) give doc 100
        ' the notes "A" newline "B", and doc 101 is written after the loop.
        Do While rsSrc.Read()
            ' A null ReceivingNumber keeps the previous value, so that row's notes join the
            ' previous group.
            If Not IsDBNull(rsSrc.Item("ReceivingNumber")) Then vDocNumber = Trim(rsSrc.Item("ReceivingNumber"))
            docID = modMain.GetDocID(conDest, vDocNumber, DeptID)
            UpdateStatus("Converting other collateral info for doc " + vDocNumber, False)
            If Not String.IsNullOrEmpty(vPrevRecNum) Then
                If vDocNumber <> vPrevRecNum Then
                    collateral = New Domain.Collateral
                    ' docID already belongs to the current row by this point, so the finished
                    ' group's document is looked up again from vPrevRecNum.
                    collateral.DocID = modMain.GetDocID(conDest, vPrevRecNum, DeptID)
                    collateral.Yr = String.Empty
                    collateral.Make = String.Empty
                    collateral.VIN = String.Empty
                    collateral.Notes = vDesc

                    Try
                        DataController.Collaterals.StoreCollateral(collateral)
                    Catch ex As Exception
                        WriteLogEntry("Exception occurred writing collateral record for doc " + vPrevRecNum + ": " + ex.Message)
                    End Try
                    vDesc = String.Empty
                End If
            End If
            docID = modMain.GetDocID(conDest, vDocNumber, DeptID)
            If Not String.IsNullOrEmpty(vDesc) Then
                vDesc = vDesc & Environment.NewLine
                vDesc = vDesc & Trim(rsSrc.Item("Notes") & String.Empty)
            Else
                vDesc = vDesc & Trim(rsSrc.Item("Notes") & String.Empty)
            End If
            ' Remembers the key that decides when the current group ends.
            vPrevRecNum = vDocNumber

        Loop
        rsSrc.Close()
        ' This writes the last group, which the loop never reaches. docID still holds the last
        ' row's document. An empty table leaves vDesc unset, so nothing is written.
        If Not String.IsNullOrEmpty(vDesc) Then
            collateral = New Domain.Collateral
            collateral.DocID = docID
            collateral.Yr = String.Empty
            collateral.Make = String.Empty
            collateral.VIN = String.Empty
            collateral.Notes = vDesc

            Try
                DataController.Collaterals.StoreCollateral(collateral)
            Catch ex As Exception
                WriteLogEntry("Exception occurred writing collateral record for doc " + vDocNumber + ": " + ex.Message)
            End Try
        End If
        CmdDest.Dispose()
        CmdSrc.Dispose()

    End Sub

    ''' <summary>
    ''' Copies LoanAmount into Documents.Consideration for each matching document.
    ''' </summary>
    Public Sub ConvertUccConsideration(ByVal conSrc As Odbc.OdbcConnection, ByVal conDest As OleDb.OleDbConnection)
        Dim CmdSrc As New Odbc.OdbcCommand
        Dim CmdDest As New OleDb.OleDbCommand
        Dim da As New Odbc.OdbcDataAdapter
        Dim rsSrc As Odbc.OdbcDataReader
        Dim dt As New DataTable
        Dim docID As Integer
        Dim vDocNumber As String
        Dim strSQL As String
        Dim sLoanAmount As String
        Dim decLoanAmount As Decimal

        CmdSrc.Connection = conSrc
        CmdDest.Connection = conDest

        mWarning = False

        ' verify department selection
        If cboDepartments.Text = "" Then
            MessageBox.Show("Please select a department from the list.", "No Department Selected")
            mWarning = True
            Exit Sub
        End If

        ' get DeptID for selected department
        Dim strDeptName As String = cboDepartments.Text
        Dim DeptID As Integer = modMain.GetDepartmentID(conDest, strDeptName)

        Dim intReceivingNum As Integer = Val(txtReceiving.Text & String.Empty)
        Dim strRecNumWhere As String = String.Empty
        If intReceivingNum > 0 Then strRecNumWhere = " WHERE ReceivingNumber >= " & intReceivingNum
        strSQL = "SELECT * FROM UCAHCPP_UCAHCPP.TXT" & strRecNumWhere & " ORDER BY ReceivingNumber"
        CmdSrc.CommandText = strSQL
        rsSrc = CmdSrc.ExecuteReader
        Do While rsSrc.Read()
            vDocNumber = String.Empty
            sLoanAmount = String.Empty
            If Not rsSrc.Item("ReceivingNumber") Is System.Convert.DBNull Then vDocNumber = Trim(CStr(rsSrc.Item("ReceivingNumber"))) & String.Empty
            docID = modMain.GetDocID(conDest, vDocNumber, DeptID)
            If Not rsSrc.Item("LoanAmount") Is System.Convert.DBNull Then sLoanAmount = rsSrc.Item("LoanAmount") & String.Empty
            ' Val reads only the leading numeric part: "1500.00" gives 1500, "1,500" gives 1 and
            ' "$1500" gives 0.
            decLoanAmount = Val(sLoanAmount & String.Empty)
            UpdateStatus("Converting Consideration amounts for doc " + vDocNumber, False)
            ' Zero, negative or unparsable amounts leave Consideration as it was.
            If decLoanAmount > 0 Then
                ' CStr formats the Decimal with the current culture, so this SQL literal is valid
                ' only where the decimal separator is a period.
                strSQL = "UPDATE Documents SET Consideration = " & CStr(decLoanAmount) _
                    & " WHERE DocID = " & CStr(docID)
                CmdDest.CommandText = strSQL
                CmdDest.ExecuteNonQuery()
            End If
        Loop
        rsSrc.Close()

        CmdSrc.Dispose()
        CmdDest.Dispose()

    End Sub

End Class
