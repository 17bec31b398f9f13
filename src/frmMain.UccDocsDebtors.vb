Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.IO
Imports System.Text
Imports ConversionStorage

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Fields"

    Private mConversionStart As DateTime

#End Region

#Region "Methods"

    ''' <summary>
    ''' Creates one document per distinct ReceivingNumber in the UCC document export, in the
    ''' selected department, along with its audit entries and instrument link. Documents must exist
    ''' before ConvertUCCDebtors runs, because that method finds them by number.
    ''' </summary>
    Public Sub ConvertUCCDocs(ByVal conSrc As OdbcConnection, _
                              ByVal conDest As OleDbConnection)

        Dim cmdSrc As New OdbcCommand
        Dim cmdDest As New OleDbCommand
        Dim daSrc As New OdbcDataAdapter
        Dim rdrSrc As OdbcDataReader
        Dim dt As New DataTable

        Dim intDeptID As Integer
        Dim intReceivingNumber As Integer
        Dim intReceivingRows As Integer
        Dim strDeptName As String
        Dim strWhere As String = String.Empty
        Dim strTop As String = String.Empty

        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest

        mWarning = False

        If cboDepartments.Text = "" Then
            MessageBox.Show("Please select a department from the list.", "No Department Selected")
            mWarning = True

            Exit Sub
        End If

        strDeptName = cboDepartments.Text

        intDeptID = GetDepartmentID(conDest, strDeptName)

        ' Val reads a leading number and gives 0 for blank or non-numeric text. A value of 0 means
        ' no lower bound is applied.
        intReceivingNumber = Val(txtReceiving.Text & String.Empty)

        If intReceivingNumber > 0 Then
            strWhere = " WHERE ReceivingNumber >= " & intReceivingNumber
        End If

        intReceivingRows = Val(txtRows.Text & String.Empty)

        If intReceivingRows > 0 Then
            strTop = " TOP " & intReceivingRows
        End If

        ' TOP limits source rows, not documents, so repeated ReceivingNumbers yield fewer
        ' documents than the row count asked for. The WHERE clause resumes a run from a given
        ' receiving number.
        cmdSrc.CommandText = "SELECT" & strTop & " * FROM UCABCPP_UCABCPP.TXT" & strWhere & " ORDER BY ReceivingNumber"
        rdrSrc = cmdSrc.ExecuteReader

        Dim strDocNumber As String
        Dim strPrevDocNumber As String = String.Empty
        While rdrSrc.Read
            If Not rdrSrc("ReceivingNumber") Is System.Convert.DBNull Then
                Dim listDirtyFields As New List(Of DirtyFieldData)

                strDocNumber = rdrSrc("ReceivingNumber").ToString

                ' Only the first row of each ReceivingNumber creates a document and later rows
                ' with the same number are skipped. This relies on the ORDER BY ReceivingNumber in
                ' the query.
                If Not strDocNumber = strPrevDocNumber Then

                    Dim clDirty As DirtyFieldData = New DirtyFieldData()

                    clDirty.DataType = ConvertedDataType.String
                    clDirty.FieldName = "DocNumber"
                    clDirty.SingleValue = strDocNumber

                    listDirtyFields.Add(clDirty)

                    Dim strReceiptDate As String
                    If Not rdrSrc("ReceiptDate") Is System.Convert.DBNull Then
                        strReceiptDate = CStr(DateValue(Trim$(rdrSrc("ReceiptDate")) & ""))

                        clDirty = New DirtyFieldData()

                        clDirty.DataType = ConvertedDataType.Date
                        clDirty.FieldName = "RecordDate"
                        clDirty.SingleValue = strReceiptDate

                        listDirtyFields.Add(clDirty)
                    End If

                    ' A local declared inside a loop keeps its value between iterations unless
                    ' it has an initializer, so a null Initials gives no user rather than the
                    ' previous document's.
                    Dim intUserID As Integer = 0
                    Dim strInitials As String

                    If Not rdrSrc("Initials") Is System.Convert.DBNull Then
                        strInitials = rdrSrc("Initials") & String.Empty

                        intUserID = GetUserID(conDest, strInitials)

                        If intUserID = 0 Then
                            ' Unknown initials become a new active user with a blank full name and
                            ' cash drawer 1. The user ID is then read back by initials.
                            cmdDest.CommandText = "INSERT INTO Users ([UserName], [FullName], [Active], [CashDrawerID]) VALUES (?, '', " & 1 & ", " & 1 & ")"
                            cmdDest.Parameters.Clear()
                            cmdDest.Parameters.AddWithValue("@UserName", strInitials)

                            Try
                                cmdDest.ExecuteNonQuery()
                            Catch ex As Exception
                                WriteLogEntry("Exception occurred attempting to create user " & strInitials & ": " & ex.Message)
                            Finally
                                mLogWriter.Flush()
                            End Try

                            intUserID = GetUserID(conDest, strInitials)
                        End If

                        clDirty = New DirtyFieldData()

                        clDirty.DataType = ConvertedDataType.Numeric
                        clDirty.FieldName = "UserID"
                        clDirty.SingleValue = intUserID

                        listDirtyFields.Add(clDirty)
                    End If

                    Dim strFileNumber As String = String.Empty

                    If Not IsDBNull(rdrSrc("UCCNumber")) Then
                        strFileNumber = rdrSrc("UCCNumber") & String.Empty

                        ' A UCCNumber of "0" means no file number and is stored as empty text.
                        If strFileNumber = "0" Then
                            strFileNumber = String.Empty
                        End If
                    End If

                    Dim decConsideration As Decimal
                    decConsideration = 0

                    clDirty = New DirtyFieldData()

                    clDirty.DataType = ConvertedDataType.Numeric
                    clDirty.FieldName = "Consideration"
                    clDirty.SingleValue = decConsideration

                    listDirtyFields.Add(clDirty)

                    ' DocumentDate is always passed to the cleaner as Nothing, because the export
                    ' has no document date.
                    Dim strDocDate As String = Nothing

                    clDirty = New DirtyFieldData()

                    clDirty.DataType = ConvertedDataType.Date
                    clDirty.FieldName = "DocumentDate"
                    clDirty.SingleValue = strDocDate

                    listDirtyFields.Add(clDirty)

                    ' Like intUserID, this is reset for each document, so a null InstrumentCode
                    ' gives no instrument rather than the previous document's.
                    Dim strInstCode As String = Nothing
                    Dim intInstID As Integer

                    If Not rdrSrc("InstrumentCode") Is System.Convert.DBNull Then
                        strInstCode = rdrSrc("InstrumentCode") & ""

                        intInstID = GetInstIDByCode(conDest, strInstCode)

                        clDirty = New DirtyFieldData()

                        clDirty.DataType = ConvertedDataType.Numeric
                        clDirty.FieldName = "InstrumentID"
                        clDirty.SingleValue = intInstID

                        listDirtyFields.Add(clDirty)
                    End If

                    ' The document fields below come from the cleaned values, not from the raw
                    ' reader columns.
                    Dim cleanDoc As CleanedUpDocument = DocumentTextCleaner.Clean(listDirtyFields)

                    UpdateStatus("Converting UCC document " & strDocNumber, False)

                    Dim dtCreated, dtModified As DateTime

                    dtCreated = Now.Date + Now.TimeOfDay
                    dtModified = Now.Date + Now.TimeOfDay

                    Dim intVersion As Integer
                    Dim intPages As Integer

                    intVersion = 1
                    intPages = 1

                    Dim clDoc As New ConversionStorage.Domain.Document
                    clDoc.DocNum = cleanDoc.DocNumber
                    clDoc.DocDate = cleanDoc.DocDate
                    clDoc.RecDateTime = cleanDoc.RecordDateTime
                    clDoc.DeptID = intDeptID
                    clDoc.Consideration = cleanDoc.Consideration
                    clDoc.Notes = String.Empty
                    clDoc.CreatorID = cleanDoc.UserID
                    clDoc.DateCreated = dtCreated
                    clDoc.DateModified = dtModified
                    clDoc.DateReturned = Nothing
                    clDoc.Pages = intPages
                    clDoc.CustID = 0
                    clDoc.UCCDesc = String.Empty
                    clDoc.ReturnTo = String.Empty
                    clDoc.ReturnAddress1 = String.Empty
                    clDoc.ReturnAddress2 = String.Empty
                    clDoc.ReturnCity = String.Empty
                    clDoc.ReturnState = String.Empty
                    clDoc.ReturnZip = String.Empty
                    clDoc.FileNumber = strFileNumber
                    clDoc.OldDocNumber = String.Empty
                    clDoc.Paid = 0D
                    clDoc.eVendorID = 0
                    clDoc.ReceivedFrom = String.Empty
                    clDoc.TitleNumber = String.Empty
                    clDoc.ReleasedBy = String.Empty
                    clDoc.ReceiptID = 0

                    ' A failed insert is logged and the rest of the document is skipped.
                    Try
                        ConversionStorage.DataController.Documents.StoreDocument(clDoc)
                    Catch ex As Exception
                        WriteLogEntry("Exception occurred writing document " & strDocNumber & ": " & ex.Message)
                        strPrevDocNumber = strDocNumber
                        Continue While
                    Finally
                        mLogWriter.Flush()
                    End Try

                    Dim intDocID As Integer
                    ' StoreDocument returns nothing here, so the new ID is read back by document
                    ' number within the department.
                    intDocID = GetDocID(conDest, strDocNumber, intDeptID)

                    Dim listLogEntries As New List(Of ConversionStorage.Domain.EventLog)

                    Dim clLogCreated As New ConversionStorage.Domain.EventLog
                    clLogCreated.Title = "Converted"
                    clLogCreated.Details = "Document " & strDocNumber & " was converted into Document Pro."
                    clLogCreated.ItemType = ConversionStorage.Core.LogItemType.MainDocument
                    ' The event time is written as long time, then short date.
                    clLogCreated.EventDateTime = Now.ToLongTimeString & " " & Now.ToShortDateString
                    ' The "Converted" entry is attributed to user 1 at the time of conversion. The
                    ' "Created" entry keeps the original user and receipt time.
                    clLogCreated.UserID = 1
                    clLogCreated.ItemID = intDocID
                    clLogCreated.WorkStation = GetMachineName()

                    listLogEntries.Add(clLogCreated)

                    clLogCreated = New ConversionStorage.Domain.EventLog
                    clLogCreated.Title = "Created"
                    clLogCreated.Details = "Document " & strDocNumber & " created."
                    clLogCreated.ItemType = ConversionStorage.Core.LogItemType.MainDocument
                    clLogCreated.EventDateTime = cleanDoc.RecordDateTime
                    clLogCreated.ItemID = intDocID
                    clLogCreated.UserID = intUserID
                    clLogCreated.WorkStation = GetMachineName()

                    listLogEntries.Add(clLogCreated)

                    If intVersion > 1 Then
                        Dim clLogModified As ConversionStorage.Domain.EventLog

                        clLogModified = New ConversionStorage.Domain.EventLog
                        clLogModified.Title = "Modified"
                        clLogModified.Details = "Document " & strDocNumber & " was modified."
                        clLogModified.ItemType = ConversionStorage.Core.LogItemType.MainDocument
                        clLogModified.EventDateTime = cleanDoc.RecordDateTime
                        clLogModified.ItemID = intDocID
                        clLogModified.UserID = 1
                        clLogModified.WorkStation = String.Empty

                        listLogEntries.Add(clLogModified)
                    End If

                    DataController.EventLogProvider.StoreEventLogs(listLogEntries)

                    ' The instrument is looked up again after the document is stored. If the code
                    ' is unknown, an instrument is created using the code as both name and code,
                    ' and its ID is read back before linking. A document without a code is linked
                    ' to no instrument.
                    intInstID = GetInstIDByCode(conDest, strInstCode)

                    If intInstID = 0 AndAlso strInstCode IsNot Nothing Then
                        Dim listInstruments As New List(Of ConversionStorage.Domain.Instrument)
                        Dim clInstrument As New ConversionStorage.Domain.Instrument()
                        clInstrument.Code = strInstCode
                        clInstrument.Name = strInstCode

                        clInstrument.BookTypeID = 0
                        clInstrument.Party1 = String.Empty
                        clInstrument.Party2 = String.Empty

                        listInstruments.Add(clInstrument)

                        DataController.Instruments.StoreInstruments(listInstruments)

                        WriteLogEntry(strDocNumber & "> Instrument not found. Added new instrument using code " & strInstCode & " for the name and code fields.")

                        intInstID = GetInstIDByCode(conDest, strInstCode)
                    End If

                    Dim strBook As String
                    Dim strPage As String

                    strBook = String.Empty
                    strPage = String.Empty

                    Dim clDI As New ConversionStorage.Domain.DocumentInstrument

                    clDI.DocumentId = intDocID
                    clDI.InstrumentId = intInstID
                    clDI.Book = strBook
                    clDI.Page = strPage

                    DataController.DocumentInstruments.StoreDocumentInstrument(clDI)

                    ' Lets the form repaint and show status between documents during a long run.
                    Application.DoEvents()

                End If

            End If
            ' This is updated even for rows with a null ReceivingNumber. Such rows leave
            ' strDocNumber unchanged.
            strPrevDocNumber = strDocNumber
        End While

        rdrSrc.Close()
        cmdSrc.Dispose()
        cmdDest.Dispose()

    End Sub

    ''' <summary>
    ''' Adds a debtor party, and when present its address, for each row of the debtor export. A row
    ''' is attached to the document with the same ReceivingNumber in the selected department.
    ''' </summary>
    Public Sub ConvertUCCDebtors(ByVal conSrc As OdbcConnection, _
                                ByVal conDest As OleDbConnection)

        Dim cmdSrc As New OdbcCommand
        Dim cmdDest As New OleDbCommand
        Dim daSrc As New OdbcDataAdapter
        Dim rdrSrc As OdbcDataReader
        Dim dt As New DataTable

        Dim intDeptID As Integer
        Dim intDocID As Integer
        Dim intReceivingNumber As Integer
        Dim strDeptName As String
        Dim strWhere As String = String.Empty

        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest

        mWarning = False

        If cboDepartments.Text = "" Then
            MessageBox.Show("Please select a department from the list.", "No Department Selected")
            mWarning = True

            Exit Sub
        End If

        strDeptName = cboDepartments.Text

        intDeptID = GetDepartmentID(conDest, strDeptName)

        intReceivingNumber = Val(txtReceiving.Text & String.Empty)

        If intReceivingNumber > 0 Then
            strWhere = " WHERE ReceivingNumber >= " & intReceivingNumber
        End If

        ' Rows are ordered by SeqNumber within each document. SeqNumber becomes the party's
        ' SortOrder.
        cmdSrc.CommandText = "SELECT * FROM UCAECPP_UCAECPP.TXT" & strWhere & " ORDER BY ReceivingNumber, SeqNumber"

        rdrSrc = cmdSrc.ExecuteReader

        While rdrSrc.Read
            Dim strDocNumber As String = String.Empty
            Dim strDebtorName As String = String.Empty
            Dim listDirtyFields As New List(Of DirtyFieldData)

            ' intDocID is declared for the whole method, so it is cleared for a row with a null
            ' ReceivingNumber, which then finds no document.
            intDocID = 0
            If Not rdrSrc("ReceivingNumber") Is System.Convert.DBNull Then
                strDocNumber = Trim$(rdrSrc("ReceivingNumber")) & String.Empty

                intDocID = GetDocID(conDest, strDocNumber, intDeptID)

                Dim clDirty As New DirtyFieldData()
                clDirty.DataType = ConvertedDataType.String
                clDirty.FieldName = "DocNumber"
                clDirty.SingleValue = strDocNumber

                listDirtyFields.Add(clDirty)
            End If

            If Not rdrSrc("DebtorName") Is System.Convert.DBNull Then
                strDebtorName = Trim$(rdrSrc("DebtorName")) & String.Empty
            Else
                strDebtorName = String.Empty
            End If

            Dim clDirtyP As New DirtyFieldData()
            clDirtyP.DataType = ConvertedDataType.String
            clDirtyP.FieldName = "PartyName"
            clDirtyP.SingleValue = strDebtorName

            listDirtyFields.Add(clDirtyP)

            Dim intSeqNumber As Integer

            If Not rdrSrc("SeqNumber") Is System.Convert.DBNull Then
                intSeqNumber = Val(rdrSrc("SeqNumber") & String.Empty)
            Else
                intSeqNumber = 0
            End If

            Dim clDirtySO As New DirtyFieldData()
            clDirtySO.DataType = ConvertedDataType.Numeric
            clDirtySO.FieldName = "SortOrder"
            clDirtySO.SingleValue = intSeqNumber

            listDirtyFields.Add(clDirtySO)

            clDirtyP = New DirtyFieldData()
            clDirtyP.DataType = ConvertedDataType.Numeric
            clDirtyP.FieldName = "PartyType"
            clDirtyP.SingleValue = ConversionStorage.Domain.PartyType.DebtorParty

            listDirtyFields.Add(clDirtyP)

            Dim cleanPt As CleanedUpParty = PartyTextCleaner.Clean(listDirtyFields)

            Dim clParty As New ConversionStorage.Domain.Party
            clParty.DocumentID = intDocID
            clParty.PartyName = cleanPt.PartyName
            clParty.PartyType = cleanPt.PartyType
            clParty.SortOrder = cleanPt.SortOrder
            UpdateStatus("Converting Debtor Party " & strDebtorName, False)
            ' A party whose document was not found is only logged. Its address is then skipped,
            ' because no PartyID is found for it.
            If intDocID > 0 Then
                Try
                    ConversionStorage.DataController.Parties.StoreParty(clParty)
                Catch ex As Exception
                    WriteLogEntry(strDocNumber & "> exception occurred writing debtor party record: " & ex.Message)
                Finally
                    mLogWriter.Flush()
                End Try
            Else
                WriteLogEntry(strDocNumber & "> no document found for debtor party " & clParty.PartyName)
            End If

            ' The new PartyID is read back by document, type and sort order, so SeqNumber must be
            ' unique among a document's debtors. A missing row gives Nothing, which Val turns into
            ' 0.
            cmdDest.CommandText = "SELECT PartyID FROM Parties WHERE DocID = " & intDocID & " AND PartyType = 2 AND SortOrder = " & intSeqNumber

            Dim intPartyID As Integer
            intPartyID = Val(cmdDest.ExecuteScalar & String.Empty)

            Dim strAddress1 As String
            Dim strAddress2 As String
            Dim strAddress3 As String
            Dim strZipcode As String
            Dim strCity As String
            Dim strState As String
            Dim strWord As String
            Dim strCityStateZip As String

            strAddress1 = String.Empty
            strAddress2 = String.Empty
            strAddress3 = String.Empty
            strZipcode = String.Empty

            strCity = String.Empty
            strState = String.Empty
            strCityStateZip = String.Empty
            strWord = String.Empty

            If Not rdrSrc("Address1") Is System.Convert.DBNull Then
                strAddress1 = Trim$(rdrSrc("Address1")) & String.Empty
            End If

            If Not rdrSrc("Address2") Is System.Convert.DBNull Then
                strAddress2 = Trim$(rdrSrc("Address2")) & String.Empty
            End If

            If Not rdrSrc("Address3") Is System.Convert.DBNull Then
                strAddress3 = Trim$(rdrSrc("Address3")) & String.Empty
            End If

            If Not rdrSrc("ZipCode") Is System.Convert.DBNull Then
                strZipcode = Trim$(rdrSrc("ZipCode")) & String.Empty
            Else
                strZipcode = String.Empty
            End If

            ' A row with no address lines and no ZIP stores no address record.
            If (String.IsNullOrEmpty(strAddress1) And String.IsNullOrEmpty(strAddress2) And String.IsNullOrEmpty(strAddress3) And String.IsNullOrEmpty(strZipcode)) Then
                Continue While
            End If

            ' With no ZipCode column value, the last address line (Address3, else Address2) is
            ' parsed from its end. For example, "Springfield, IL 62701" gives ZIP "62701", then
            ' state "IL", then city "Springfield".
            If String.IsNullOrEmpty(strZipcode) Then
                'Get the ZIP either from Address3 or Address2
                If String.IsNullOrEmpty(strAddress3) Then
                    strCityStateZip = strAddress2
                Else
                    strCityStateZip = strAddress3
                End If

                ' With no space in the line, no token is taken. strWord stays empty and the whole
                ' line is left as the city.
                If strCityStateZip.Contains(" ") Then
                    strWord = Microsoft.VisualBasic.Right(strCityStateZip, (strCityStateZip.Length - (strCityStateZip.LastIndexOf(" ") + 1)))
                End If

                ' A 5- or 10-character token whose first five characters are numeric counts as a
                ' ZIP.
                If (strWord.Length = 5 Or strWord.Length = 10) And IsNumeric(Microsoft.VisualBasic.Left(strWord, 5)) Then
                    strZipcode = strWord
                Else
                    strZipcode = String.Empty
                    ' A last token that is not ZIP-shaped is taken as the state, for example
                    ' "City, ST".
                    strState = strWord.ToUpper
                End If

                'clear the state from the zip, if one exists.
                strCityStateZip = Trim(strCityStateZip.Substring(0, strCityStateZip.Length - (strWord.Length)))
                strWord = String.Empty

                If String.IsNullOrEmpty(strState) Then
                    If strCityStateZip.Contains(" ") Then
                        strWord = Microsoft.VisualBasic.Right(strCityStateZip, (strCityStateZip.Length - (strCityStateZip.LastIndexOf(" ") + 1)))
                    End If
                End If

                ' Only a 2-character token becomes the state. Anything else is logged.
                If String.IsNullOrEmpty(strState) And strWord.Length = 2 Then
                    strState = strWord.ToUpper
                ElseIf Not String.IsNullOrEmpty(strState) Then
                    ' The state was already taken from the last token.
                ElseIf String.IsNullOrEmpty(strWord) Then
                    WriteLogEntry(strDocNumber & "> no correct state listing for debtor party address.")
                Else
                    WriteLogEntry(strDocNumber & "> Invalid state format for debtor party address.")
                End If

                ' The token taken is cut from the city text whether or not it became the state.
                strCityStateZip = Trim(strCityStateZip.Substring(0, strCityStateZip.Length - strWord.Length))
                strWord = String.Empty

                If Not String.IsNullOrEmpty(strCityStateZip) Then
                    strCity = Trim(strCityStateZip)
                Else
                    strCity = String.Empty
                End If

                ' Drops the comma left between city and state, as in "Springfield,".
                If strCity.EndsWith(",") Then
                    strCity = strCity.Substring(0, strCity.Length - 1)
                End If

            Else 'zip is not blank and we need to check for state and other stuff.
                'Get the ZIP either from Address3 or Address2
                If String.IsNullOrEmpty(strAddress3) Then
                    strCityStateZip = strAddress2
                Else
                    strCityStateZip = strAddress3
                End If

                If strCityStateZip.Contains(" ") Then
                    strWord = Microsoft.VisualBasic.Right(strCityStateZip, (strCityStateZip.Length - (strCityStateZip.LastIndexOf(" ") + 1)))
                End If

                ' When ZipCode is filled, a ZIP-shaped last token is dropped from the city text
                ' but never replaces the ZipCode column. Any other last token is taken as the
                ' state.
                If strWord.Length = 5 Or strWord.Length = 10 And IsNumeric(Microsoft.VisualBasic.Left(strWord, 5)) Then
                Else
                    strState = strWord.ToUpper
                End If

                strCityStateZip = Trim(strCityStateZip.Substring(0, strCityStateZip.Length - strWord.Length))
                strWord = String.Empty

                If String.IsNullOrEmpty(strState) Then
                    If strCityStateZip.Contains(" ") Then
                        strWord = Microsoft.VisualBasic.Right(strCityStateZip, (strCityStateZip.Length - (strCityStateZip.LastIndexOf(" ") + 1)))
                    End If
                End If

                If String.IsNullOrEmpty(strState) And strWord.Length = 2 Then
                    strState = strWord.ToUpper
                ElseIf Not String.IsNullOrEmpty(strState) Then
                    ' The state was already taken from the last token.
                ElseIf String.IsNullOrEmpty(strWord) Then
                    WriteLogEntry(strDocNumber & "> no correct state listing for debtor party address.")
                Else
                    WriteLogEntry(strDocNumber & "> Invalid state format for debtor party address.")
                End If

                strCityStateZip = Trim(strCityStateZip.Substring(0, strCityStateZip.Length - strWord.Length))

                strWord = String.Empty

                If Not String.IsNullOrEmpty(strCityStateZip) Then
                    strCity = Trim(strCityStateZip)
                Else
                    strCity = String.Empty
                End If

                If strCity.EndsWith(",") Then
                    strCity = strCity.Substring(0, strCity.Length - 1)
                End If
            End If

            ' A state or city still missing after parsing is looked up from the ZIP.
            If Not String.IsNullOrEmpty(strZipcode) And String.IsNullOrEmpty(strState) Then
                strState = GetStateFromZip(conDest, strZipcode)
            End If

            If Not String.IsNullOrEmpty(strZipcode) And String.IsNullOrEmpty(strCity) Then
                strCity = GetCityFromZip(conDest, strZipcode)
            End If

            ' Address3 feeds only the city/state/ZIP parse and is not stored. Address2 is stored
            ' as read, even when it was the line that held city, state and ZIP.
            Dim clPa As New ConversionStorage.Domain.PartyAddress
            clPa.PartyID = intPartyID
            clPa.Address1 = strAddress1
            clPa.Address2 = strAddress2
            clPa.City = strCity
            clPa.State = strState
            clPa.Zip = strZipcode
            ' An address is stored only when a party row was found for it.
            If intPartyID > 0 Then
                Try
                    ConversionStorage.DataController.PartyAddresses.StorePartyAddress(clPa)
                Catch ex As Exception
                    WriteLogEntry(strDocNumber & "> exception occurred writing debtor party address.")
                Finally
                    mLogWriter.Flush()
                End Try
            End If
        End While

        rdrSrc.Close()
        cmdSrc.Dispose()
        cmdDest.Dispose()

    End Sub

#End Region

End Class
