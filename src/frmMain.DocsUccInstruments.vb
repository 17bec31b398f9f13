Imports System.Data.OleDb
Imports ConversionStorage
Imports ConversionStorage.Domain
Imports ConversionStorage.DataController

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private mLastDate As Date

    ''' <summary>
    ''' Converts each distinct ReceivingNumber in the source file into one document, with its user,
    ''' notes, event log entries and book/page link. Departments, users and instruments are looked
    ''' up in the destination by name or code.
    ''' </summary>
    Public Sub ConvertDocs(ByVal conSrc As Odbc.OdbcConnection, ByVal conDest As OleDb.OleDbConnection)
        Dim cmdSrc As New Odbc.OdbcCommand
        Dim cmdDest As New OleDb.OleDbCommand
        Dim adapter As New Odbc.OdbcDataAdapter
        Dim rsSrc As Odbc.OdbcDataReader
        Dim dt As New DataTable

        Dim intVersion As Integer, j As Integer

        Dim strSQL As String
        Dim strDept As String, strStartDocNumber As String
        Dim strDocNumber As String

        Dim lngDeptID As Integer

        Dim dtInsert As Date, dtCheck As Date
        Dim lngDocID As Integer
        Dim lngUserID As Integer, lngInstID As Integer

        'The following variables are used for import and validation
        Dim strInstrCode As String, strInstrName As String
        Dim strDocDate As String, strFiling As String
        Dim strUserName As String, strUserTitle As String
        Dim strItemType As String, strFromItem As String, strToItem As String
        Dim strBookNo As String, strBegPage As String, strEndPage As String
        Dim intPageCount As Integer
        Dim strFullNewDocNumber As String, strAppend As String
        Dim strIndexDocNumber As String, intInstrumentID As Integer
        Dim dblAmount As Double
        Dim strSEntryType As String, strNotes As String, strPages As String
        Dim strDocumentType As String, strIDLEDocType As String
        Dim intDocTypeID As Integer
        Dim strLastDocNumber As String

        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest
        mWarning = False
        strDept = cboDepartments.Text
        ' mWarning tells the caller that the run stopped before any row was read.
        If strDept = "" Then 'user did not enter a department to use
            MessageBox.Show("Please select a department from the list.", "No Department Selected")
            mWarning = True
            Exit Sub
        End If

        ' Every converted document gets this department, and the new document's ID is later looked
        ' up by number together with this department.
        lngDeptID = GetDepartmentID(conDest, strDept)
        strStartDocNumber = txtDocNumber.Text & ""
        ' Val turns blank or non-numeric input into 0, so "abc" behaves like no start number.
        Dim intMinReceivingNumber As Integer = Val(txtReceiving.Text & "")

        Dim strRecNumClause As String = String.Empty
        ' Zero or a negative value adds no receiving-number filter.
        If intMinReceivingNumber > 0 Then
            strRecNumClause = " WHERE  ReceivingNumber >= " & intMinReceivingNumber
        End If

        Dim numRows As Integer = Val(txtRows.Text & "")
        Dim rowsClause As String = String.Empty
        ' Zero or blank means no TOP clause, so every matching row is read.
        If numRows > 0 Then
            rowsClause = " TOP " & numRows
        End If

        If Not String.IsNullOrEmpty(strStartDocNumber) Then
            If strRecNumClause = String.Empty Then
                ' ODBC placeholders are positional, so this must stay the only "?" in the
                ' statement. If a minimum receiving number was also given, both lower bounds
                ' apply.
                strRecNumClause = " WHERE ReceivingNumber >= ?"
            Else
                strRecNumClause &= " AND ReceivingNumber >= ?"
            End If
            cmdSrc.Parameters.AddWithValue("ReceivingNumber", strStartDocNumber)
        End If
        ' ORDER BY ReceivingNumber keeps rows for the same document next to each other, which the
        ' duplicate check against strLastDocNumber depends on.
        strSQL = "SELECT" & rowsClause & " * FROM CCCCBOREP_CCBOREP.TXT" & strRecNumClause & " ORDER BY ReceivingNumber"
        cmdSrc.CommandText = strSQL
        rsSrc = cmdSrc.ExecuteReader


        strLastDocNumber = String.Empty

        Do While rsSrc.Read
            ' Rows with a null ReceivingNumber are skipped. The start number is checked again
            ' here, in addition to the SQL filter.
            If Not rsSrc.Item("ReceivingNumber") Is DBNull.Value AndAlso (String.IsNullOrEmpty(strStartDocNumber) Or Val(rsSrc.Item("ReceivingNumber") & "") >= Val(strStartDocNumber & "")) Then
                Dim documentFields As New List(Of DirtyFieldData)
                strDocNumber = rsSrc.Item("ReceivingNumber").ToString
                ' Only the first row of each run of equal receiving numbers becomes a document;
                ' the rows after it are ignored.
                If Not strDocNumber = strLastDocNumber Then
                    'NEW DOCUMENT

                    Dim dirtyField As DirtyFieldData
                    'DOC NUMBER
                    dirtyField = New DirtyFieldData
                    dirtyField.DataType = ConvertedDataType.String
                    dirtyField.FieldName = "DocNumber"
                    dirtyField.SingleValue = strDocNumber
                    documentFields.Add(dirtyField)

                    'DOCUMENT DATE
                    If Not rsSrc.Item("InstrumentDate-ISO") Is DBNull.Value Then
                        strDocDate = Trim$(rsSrc.Item("InstrumentDate-ISO")) & ""
                        dirtyField = New DirtyFieldData
                        dirtyField.DataType = ConvertedDataType.Date
                        dirtyField.FieldName = "DocumentDate"
                        dirtyField.SingleValue = strDocDate
                        documentFields.Add(dirtyField)
                    End If

                    'FILING DATE
                    If Not rsSrc.Item("FilingDate-ISO") Is DBNull.Value Then
                        ' DateValue keeps only the date part, so the record date carries no time
                        ' from this column.
                        strFiling = DateValue(Trim$(rsSrc.Item("FilingDate-ISO")) & "")
                        dirtyField = New DirtyFieldData
                        dirtyField.DataType = ConvertedDataType.Date
                        dirtyField.FieldName = "RecordDate"
                        dirtyField.SingleValue = strFiling
                        documentFields.Add(dirtyField)
                    End If

                    'USER ID
                    ' A null user leaves no user, rather than the previous document's.
                    lngUserID = 0
                    If Not rsSrc.Item("User") Is DBNull.Value Then
                        strUserName = rsSrc.Item("User") & String.Empty
                        lngUserID = GetUserID(conDest, strUserName)
                        Dim tempUser As New Domain.User
                        tempUser.UserName = strUserName
                        tempUser.FullName = String.Empty
                        tempUser.Title = String.Empty
                        tempUser.Password = String.Empty

                        ' A user name not found in the destination is created with empty name,
                        ' title and password. A failed store is only logged, and the second lookup
                        ' then decides which ID is used.
                        If lngUserID = 0 Then
                            Try
                                DataController.Users.StoreUser(tempUser)
                            Catch ex As Exception
                                WriteLogEntry("Exception occurred adding user " & strUserName & ": " & ex.Message)
                            Finally
                                mLogWriter.Flush()
                            End Try
                            lngUserID = GetUserID(conDest, strUserName)
                        End If

                        dirtyField = New DirtyFieldData
                        dirtyField.DataType = ConvertedDataType.Numeric
                        dirtyField.FieldName = "UserID"
                        dirtyField.SingleValue = CStr(lngUserID)
                        documentFields.Add(dirtyField)
                    End If


                    'INSTRUMENTCODE
                    strInstrCode = Nothing
                    If Not rsSrc.Item("InstrumentCode") Is DBNull.Value Then
                        strInstrCode = rsSrc.Item("InstrumentCode") & ""
                        ' An unknown code gives 0 here. The instrument is created further down,
                        ' after the document is stored.
                        lngInstID = GetInstIDByCode(conDest, strInstrCode)

                        dirtyField = New DirtyFieldData
                        dirtyField.DataType = ConvertedDataType.Numeric
                        dirtyField.FieldName = "InstrumentID"
                        dirtyField.SingleValue = CStr(lngInstID)
                        documentFields.Add(dirtyField)
                    End If


                    Dim dblConsideration As Decimal
                    'Consideration from Compushare CB file
                    If rsSrc.Item("Consideration") Is DBNull.Value = False Then
                        Dim strConsideration As String = rsSrc.Item("Consideration") & ""
                        ' Val reads leading digits and stops at the first other character. For
                        ' example, "1500.50" gives 1500.5, and text that does not start with a
                        ' number gives 0.
                        dblConsideration = Val(strConsideration & "")
                        dirtyField = New DirtyFieldData
                        dirtyField.DataType = ConvertedDataType.Numeric
                        dirtyField.FieldName = "Consideration"
                        dirtyField.SingleValue = CStr(dblConsideration)
                        documentFields.Add(dirtyField)
                    End If


                    'NOTES
                    'NUMBER OF WITNESSES: x
                    Dim notes As String = String.Empty
                    If rsSrc.Item("Comments") Is DBNull.Value = False Then
                        notes = rsSrc.Item("Comments") & ""
                    End If

                    Dim numWitnesses As String = String.Empty
                    If Not IsDBNull(rsSrc.Item("NumberofWitnesses")) Then
                        numWitnesses = rsSrc.Item("NumberofWitnesses") & String.Empty
                    End If

                    ' The witness count is added only when it is a positive number. It goes on its
                    ' own line after any existing comments.
                    If Not String.IsNullOrEmpty(numWitnesses) AndAlso Val(numWitnesses) > 0 Then
                        If Not String.IsNullOrEmpty(notes) Then
                            notes &= Environment.NewLine
                            notes &= "NUMBER OF WITNESSES: " & numWitnesses
                        Else
                            notes &= "NUMBER OF WITNESSES: " & numWitnesses
                        End If
                    End If

                    ' Notes is always sent, even when empty, so the cleaner always receives this
                    ' field.
                    dirtyField = New DirtyFieldData
                    dirtyField.DataType = ConvertedDataType.String
                    dirtyField.FieldName = "Notes"
                    dirtyField.SingleValue = notes
                    documentFields.Add(dirtyField)

                    'Add Book/Page Information to be saved later in documentinstrument table
                    Dim bookNum As String = String.Empty
                    If Not rsSrc.Item("FromBookNumber") Is DBNull.Value Then
                        bookNum = rsSrc.Item("FromBookNumber") & String.Empty

                    End If

                    Dim pageNum As String = String.Empty
                    If Not rsSrc.Item("FromPageNumber") Is DBNull.Value Then
                        pageNum = rsSrc.Item("FromPageNumber") & String.Empty
                    End If

                    Dim toPage As String = String.Empty
                    If Not rsSrc.Item("ToPageNumber") Is DBNull.Value Then
                        toPage = rsSrc.Item("ToPageNumber")
                    End If

                    ' The page count is inclusive. From page 10 to page 12 gives 12 - 10 + 1 = 3.
                    ' A missing or zero ending page counts as 1.
                    If Val(toPage & String.Empty) > 0 Then
                        intPageCount = Val(toPage & String.Empty) - Val(pageNum & String.Empty) + 1
                    Else
                        intPageCount = 1
                    End If

                    ' A book or page that is zero or non-numeric is stored as blank, not as "0".
                    If Val(bookNum & String.Empty) = 0 Then bookNum = String.Empty
                    If Val(pageNum & String.Empty) = 0 Then pageNum = String.Empty

                    'Document
                    Dim fullProDocument As CleanedUpDocument = DocumentTextCleaner.Clean(documentFields)

                    UpdateStatus("Converting doc " & strDocNumber, False)
                    dtInsert = Now.Date + Now.TimeOfDay
                    dtCheck = Now.Date + Now.TimeOfDay
                    'Insert Document record
                    intVersion = 1

                    'assign document values
                    Dim documentList As New List(Of Domain.Document)
                    Dim newDocument As Domain.Document
                    newDocument = New Domain.Document
                    newDocument.DocNum = fullProDocument.DocNumber
                    newDocument.DocDate = fullProDocument.DocDate
                    newDocument.RecDateTime = fullProDocument.RecordDateTime
                    newDocument.DeptID = lngDeptID
                    newDocument.Consideration = fullProDocument.Consideration
                    newDocument.Notes = fullProDocument.Notes
                    newDocument.CreatorID = fullProDocument.UserID
                    newDocument.DateCreated = dtInsert
                    newDocument.DateModified = dtCheck
                    newDocument.DateReturned = Nothing
                    newDocument.DateValidated = Nothing
                    newDocument.Pages = intPageCount
                    newDocument.CustID = 0
                    newDocument.UCCDesc = String.Empty
                    newDocument.ReturnTo = String.Empty
                    newDocument.ReturnAddress1 = String.Empty
                    newDocument.ReturnAddress2 = String.Empty
                    newDocument.ReturnCity = String.Empty
                    newDocument.ReturnState = String.Empty
                    newDocument.ReturnZip = String.Empty
                    newDocument.FileNumber = String.Empty
                    newDocument.OldDocNumber = String.Empty
                    newDocument.Paid = 0
                    newDocument.eVendorID = 0

                    newDocument.ReceivedFrom = String.Empty
                    newDocument.TitleNumber = String.Empty
                    newDocument.ReleasedBy = String.Empty
                    newDocument.ReceiptID = 0

                    documentList.Add(newDocument)

                    'NEW - INSERT 1 DOCUMENT AT A TIME
                    Try
                        ' A failed insert is logged and the rest of the document is skipped, so no
                        ' event log or book/page link is stored against another document's ID.
                        DataController.Documents.StoreDocument(newDocument)
                    Catch ex As Exception
                        WriteLogEntry("Exception occurred writing document " & strDocNumber & ": " & ex.Message)
                        strLastDocNumber = strDocNumber
                        Continue Do
                    Finally
                        mLogWriter.Flush()
                    End Try


                    'now get the document ID autogenerated by insert statement
                    lngDocID = GetDocID(conDest, strDocNumber, lngDeptID)

                    'Import Event Log
                    Dim newEventLogList As New List(Of Domain.EventLog)
                    Dim newEventLog As Domain.EventLog
                    newEventLog = New Domain.EventLog
                    newEventLog.Title = "Converted"
                    newEventLog.Details = "Document " & strDocNumber & " was converted into Document Pro."
                    newEventLog.ItemType = EventLogItem.Document
                    ' The conversion event is stamped with the current time, written as time then
                    ' date. It is attributed to user ID 1.
                    newEventLog.EventDateTime = Now.ToLongTimeString & " " & Now.ToShortDateString
                    newEventLog.UserID = 1
                    newEventLog.ItemID = lngDocID
                    newEventLog.WorkStation = GetMachineName()
                    newEventLogList.Add(newEventLog)

                    newEventLog = New Domain.EventLog
                    newEventLog.Title = "Created"
                    newEventLog.Details = "Document " & strDocNumber & " created."
                    newEventLog.ItemType = EventLogItem.Document
                    ' The creation event uses the document's record date and the user who recorded
                    ' it, not the time of conversion.
                    newEventLog.EventDateTime = fullProDocument.RecordDateTime
                    newEventLog.ItemID = lngDocID
                    newEventLog.UserID = lngUserID
                    newEventLog.WorkStation = GetMachineName()
                    newEventLogList.Add(newEventLog)

                    If intVersion > 1 Then
                        newEventLog = New Domain.EventLog
                        newEventLog.Title = "Modified"
                        newEventLog.Details = "Document " & strDocNumber & " was modified."
                        newEventLog.ItemType = EventLogItem.Document
                        newEventLog.EventDateTime = dtInsert
                        newEventLog.ItemID = lngDocID
                        newEventLog.UserID = 1
                        newEventLog.WorkStation = String.Empty
                        newEventLogList.Add(newEventLog)
                    End If
                    'END EVENT LOG IMPORT


                    ConversionStorage.DataController.EventLogProvider.StoreEventLogs(newEventLogList)

                    'now import the document - book & page association
                    lngInstID = GetInstIDByCode(conDest, strInstrCode)
                    ' An instrument code that is still unknown is added, with the code used as
                    ' both name and code. It is then looked up again to get its generated ID. A
                    ' document without a code is linked to no instrument.
                    If lngInstID = 0 AndAlso strInstrCode IsNot Nothing Then
                        'new instrument code
                        Dim instToStore As New List(Of Instrument)
                        Dim newInst As New Instrument
                        newInst.Code = strInstrCode
                        newInst.Name = strInstrCode
                        newInst.BookTypeID = 0
                        newInst.Party1 = String.Empty
                        newInst.Party2 = String.Empty
                        instToStore.Add(newInst)

                        ConversionStorage.DataController.Instruments.StoreInstruments(instToStore)

                        WriteLogEntry(strDocNumber & "> Instrument not found. Added new instrument using code " & strInstrCode & " for the name and code fields.")
                        lngInstID = GetInstIDByCode(conDest, strInstrCode)
                    End If

                    Dim newDocInst As New DocumentInstrument
                    newDocInst.DocumentId = lngDocID
                    newDocInst.InstrumentId = lngInstID
                    newDocInst.Book = bookNum
                    newDocInst.Page = pageNum
                    DataController.DocumentInstruments.StoreDocumentInstrument(newDocInst)

                    ' Lets the form repaint and handle input between documents during a long run.
                    System.Windows.Forms.Application.DoEvents()
                End If
            End If


            strLastDocNumber = strDocNumber

        Loop

        rsSrc.Close()
        cmdSrc.Dispose()
        cmdDest.Dispose()

    End Sub
    ''' <summary>
    ''' Imports instrument types from the UCC file, adding only those whose cleaned name is not
    ''' already present.
    ''' </summary>
    Public Sub ConvertUCCInstruments(ByVal conSrc As Odbc.OdbcConnection, ByVal conDest As OleDb.OleDbConnection)
        Dim cmdSrc As New Odbc.OdbcCommand
        Dim cmdDest As New OleDb.OleDbCommand
        Dim rsSrc As Odbc.OdbcDataReader

        Dim strSQL As String

        Dim strDept As String

        Dim lngDeptID As Integer

        cmdSrc.Connection = conSrc
        cmdDest.Connection = conDest
        mWarning = False

        strDept = cboDepartments.Text

        If strDept = "" Then 'user did not enter a department to use
            MessageBox.Show("Please select a department from the list.", "No Department Selected")
            mWarning = True
            Exit Sub
        End If

        lngDeptID = GetDepartmentID(conDest, strDept)

        ' The whole file is read with no filter or ordering. Duplicates are handled by the name
        ' lookup below.
        strSQL = "SELECT * FROM UCAFREP_UCAFREP.TXT"
        cmdSrc.CommandText = strSQL
        rsSrc = cmdSrc.ExecuteReader()

        Do While rsSrc.Read
            Dim instrumentName As String = String.Empty
            Dim instrumentCode As String = String.Empty
            Dim dirtyFields As New List(Of DirtyFieldData)

            'insert instrument
            Dim dirtyField As DirtyFieldData
            ' Rows without a description are skipped entirely, even if they have a code.
            If Not rsSrc.Item("InstrumentDescription") Is DBNull.Value Then
                'Name field
                instrumentName = Trim$(rsSrc.Item("InstrumentDescription")) & String.Empty
                dirtyField = New DirtyFieldData
                dirtyField.DataType = ConvertedDataType.String
                dirtyField.FieldName = "InstrumentName"
                dirtyField.SingleValue = instrumentName
                dirtyFields.Add(dirtyField)

                'Code field
                instrumentCode = Trim$(rsSrc.Item("InstrumentCode") & String.Empty)
                dirtyField = New DirtyFieldData
                dirtyField.DataType = ConvertedDataType.String
                dirtyField.FieldName = "InstrumentCode"
                dirtyField.SingleValue = instrumentCode
                dirtyFields.Add(dirtyField)

                'clean up text
                Dim cleanInstrument As CleanedUpInstrument = InstrumentTextCleaner.Clean(dirtyFields)

                Dim newInstrument As New Instrument

                newInstrument.Name = cleanInstrument.InstName
                newInstrument.Code = cleanInstrument.InstCode
                newInstrument.BookTypeID = 0
                newInstrument.Party1 = String.Empty
                newInstrument.Party2 = String.Empty

                Dim lngInstID As Integer

                strSQL = "SELECT InstrumentID FROM Instruments WHERE [Name] = ?"

                cmdDest.CommandText = strSQL
                ' The same command is reused for every row, so the previous row's parameter must
                ' be cleared first.
                cmdDest.Parameters.Clear()
                ' A null cleaned name is sent as an empty string.
                cmdDest.Parameters.AddWithValue("@Name", If(newInstrument.Name, String.Empty))

                ' When no row matches, ExecuteScalar's result concatenated with an empty string is
                ' blank, and Val gives 0.
                lngInstID = Val(cmdDest.ExecuteScalar & String.Empty)

                ' Existing instruments are matched by name only. A new name is added even if its
                ' code is already used.
                If lngInstID = 0 Then
                    DataController.Instruments.StoreInstrument(newInstrument)
                End If
            End If
        Loop
        rsSrc.Close()
        cmdDest.Dispose()
        cmdSrc.Dispose()

    End Sub
End Class
