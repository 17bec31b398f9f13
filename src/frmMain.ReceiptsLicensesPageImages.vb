Imports System.IO
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports ConversionStorage
Imports ConversionStorage.Domain

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Gives each document of the selected department that has no receipt yet (ReceiptID 0) a
    ''' receipt made from the document's own rows and its first grantor and grantee, cleaned by
    ''' ReceiptTextCleaner.
    ''' </summary>
    Public Sub ConvertReceipts(ByVal conDest As OleDbConnection)
        ' Holds the receipts' field lists and the matching document ids as parallel lists, so
        ' receipts(i) always belongs to docIDs(i).
        Dim cmdDest As New OleDbCommand
        Dim dr As OleDbDataReader
        Dim receipts As New List(Of List(Of DirtyFieldData))
        Dim docIDs As New List(Of Integer)

        cmdDest.Connection = conDest
        ' Cleared on each run and set only when no department is selected.
        mWarning = False

        If cboDepartments.Text = "" Then
            MessageBox.Show("Please select a department from the list.", "No Department Selected")
            mWarning = True
            Exit Sub
        End If
        Dim deptID As Integer = GetDepartmentID(conDest, cboDepartments.Text)

        ' The documents are read to the end first, so that no reader is open while receipts are
        ' written.
        cmdDest.CommandText = "SELECT DocID, DocNumber, RecordDateTime, FileNumber, ReceivedFrom, ReturnTo FROM Documents WHERE DepartmentID = ? AND ReceiptID = 0 ORDER BY DocID"
        ' OleDb binds "?" placeholders by position, so the parameter name is not used to match.
        cmdDest.Parameters.AddWithValue("@DepartmentID", deptID)
        dr = cmdDest.ExecuteReader()
        While dr.Read()
            ' IsDate is checked before CDate, so a null or non-date value gives empty time and
            ' date strings instead of an exception.
            Dim recorded As Object = dr("RecordDateTime")
            ' The time goes before the date, because the cleaner joins the date with the time read
            ' so far.
            receipts.Add(New List(Of DirtyFieldData) From {
                ReceiptField("ReceiptNumber", dr("DocNumber") & String.Empty),
                ReceiptField("DocNumber", dr("DocNumber") & String.Empty),
                ReceiptField("ReceiptTime", If(IsDate(recorded), CDate(recorded).ToLongTimeString, String.Empty)),
                ReceiptField("ReceiptDate", If(IsDate(recorded), CDate(recorded).ToShortDateString, String.Empty)),
                ReceiptField("FileNo", dr("FileNumber") & String.Empty),
                ReceiptField("CustomerName", dr("ReceivedFrom") & String.Empty),
                ReceiptField("ReturnName", dr("ReturnTo") & String.Empty)})
            ' Added in the same pass as the receipt's field list, which keeps both lists the same
            ' length.
            docIDs.Add(dr("DocID"))
        End While
        dr.Close()

        For i As Integer = 0 To docIDs.Count - 1
            Dim fields As List(Of DirtyFieldData) = receipts(i)
            ' Index 0 is the ReceiptNumber field, which holds the document number. Grantor and
            ' grantee are appended after it, so index 0 stays in place.
            Dim docNumber As String = fields(0).SingleValue
            UpdateStatus("Converting receipt for doc " & docNumber, False)

            ' The command text is set once and reused for both party types. ExecuteScalar returns
            ' PartyName from the first row in SortOrder. When there is no party, Nothing &
            ' String.Empty gives "". Type 1 is stored as Grantor and type 2 as Grantee.
            cmdDest.CommandText = "SELECT PartyName FROM Parties WHERE DocID = ? AND PartyType = ? ORDER BY SortOrder"
            For partyType As Integer = 1 To 2
                ' Clearing is required because the department parameter, and the previous pass's
                ' parameters, would otherwise still be bound ahead of the new ones by position.
                cmdDest.Parameters.Clear()
                cmdDest.Parameters.AddWithValue("@DocID", docIDs(i))
                cmdDest.Parameters.AddWithValue("@PartyType", partyType)
                fields.Add(ReceiptField(If(partyType = 1, "Grantor", "Grantee"), cmdDest.ExecuteScalar() & String.Empty))
            Next

            Dim receipt As CleanedUpReceipt = ReceiptTextCleaner.Clean(fields)

            ' The new receipt is the one with the highest id, and the document is pointed at it.
            Try
                cmdDest.CommandText = "INSERT INTO Receipts (ReceiptNumber, ReceiptDateTime, ReceivedFrom, ReturnedTo, FileNo, Grantor, Grantee) VALUES (?, ?, ?, ?, ?, ?, ?)"
                cmdDest.Parameters.Clear()
                cmdDest.Parameters.AddWithValue("@ReceiptNumber", receipt.ReceiptNumber)
                ' A Nothing ReceiptDateTime is written as DBNull rather than as a date.
                cmdDest.Parameters.AddWithValue("@ReceiptDateTime", If(receipt.ReceiptDateTime, System.Convert.DBNull))
                cmdDest.Parameters.AddWithValue("@ReceivedFrom", receipt.ReceivedFrom)
                cmdDest.Parameters.AddWithValue("@ReturnedTo", receipt.ReturnedTo)
                cmdDest.Parameters.AddWithValue("@FileNo", receipt.FileNo)
                cmdDest.Parameters.AddWithValue("@Grantor", receipt.Grantor)
                cmdDest.Parameters.AddWithValue("@Grantee", receipt.Grantee)
                cmdDest.ExecuteNonQuery()

                ' This runs only if the insert above did not throw, since both statements share
                ' one Try.
                cmdDest.CommandText = "UPDATE Documents SET ReceiptID = (SELECT MAX(ReceiptID) FROM Receipts) WHERE DocID = ?"
                cmdDest.Parameters.Clear()
                cmdDest.Parameters.AddWithValue("@DocID", docIDs(i))
                cmdDest.ExecuteNonQuery()
            Catch ex As Exception
                ' A failed insert leaves the document with ReceiptID 0, so a later run selects it
                ' again. The loop goes on to the next document.
                WriteLogEntry(docNumber & "> exception occurred writing receipt: " & ex.Message)
            Finally
                mLogWriter.Flush()
            End Try
        Next

        cmdDest.Dispose()
    End Sub

    Private Function ReceiptField(ByVal name As String, ByVal value As String) As DirtyFieldData
        Dim field As New DirtyFieldData
        ' Only ReceiptDate is typed as Date. ReceiptTime and the name fields are passed as plain
        ' strings.
        field.DataType = If(name = "ReceiptDate", ConvertedDataType.Date, ConvertedDataType.String)
        field.FieldName = name
        field.SingleValue = value
        Return field
    End Function

    ''' <summary>
    ''' Converts each row of the marriage license export into a document of the selected
    ''' department, unless one with that number is there already: its event logs, its MARRIAGE LIC
    ''' instrument, the groom as grantor and the bride as grantee. The columns are the field names
    ''' DocumentXmlCleaner knows.
    ''' </summary>
    Public Sub ConvertMarriageLicenses(ByVal conSrc As OdbcConnection, ByVal conDest As OleDbConnection)
        Dim cmdSrc As New OdbcCommand
        Dim daSrc As New OdbcDataAdapter
        Dim dtSrc As New DataTable
        ' Never assigned, so it supplies Nothing to the nullable date properties below.
        Dim nullDate As Date?

        cmdSrc.Connection = conSrc
        mWarning = False

        If cboDepartments.Text = "" Then
            MessageBox.Show("Please select a department from the list.", "No Department Selected")
            mWarning = True
            Exit Sub
        End If
        Dim deptID As Integer = GetDepartmentID(conDest, cboDepartments.Text)

        ' The text file is queried as a table through the ODBC connection, so conSrc must point at
        ' the folder that holds it.
        cmdSrc.CommandText = "SELECT * FROM MARRIAGELIC.TXT"
        daSrc.SelectCommand = cmdSrc
        ' All rows are loaded into memory before any document is written.
        daSrc.Fill(dtSrc)

        For Each row As DataRow In dtSrc.Rows
            ' Every column that holds a value becomes one field.
            Dim fields As New List(Of DirtyDocumentField)
            For Each column As DataColumn In dtSrc.Columns
                ' Null columns are left out, so the cleaner sees only the fields a row actually
                ' has. Values holds the same trimmed text as SingleValue.
                If Not IsDBNull(row(column)) Then
                    Dim field As New DirtyDocumentField
                    field.FieldName = column.ColumnName
                    field.DataType = ConvertedDataType.String
                    field.SingleValue = Trim(row(column).ToString)
                    field.Values.Add(field.SingleValue)
                    fields.Add(field)
                End If
            Next
            Dim license As DirtyDocument = DocumentXmlCleaner.Clean(fields)
            ' Appending String.Empty turns a Nothing document number into "".
            Dim docNumber As String = license.DocNumber & String.Empty

            UpdateStatus("Converting marriage license " & docNumber, False)
            ' Cleaner errors are logged, but the row is still converted.
            If Not String.IsNullOrEmpty(license.ErrorLog) Then WriteLogEntry(docNumber & "> " & license.ErrorLog)
            ' The number is looked up within the department, so running this again adds no
            ' duplicate documents.
            If GetDocID(conDest, docNumber, deptID) > 0 Then
                WriteLogEntry(docNumber & "> document already exists, marriage license skipped.")
                Continue For
            End If

            ' A record date that is not a valid date falls back to 1/1/1900. That date is also
            ' used for the "Created" event log below.
            Dim recordDate As Date = If(IsDate(license.RecordDateTime), CDate(license.RecordDateTime), DateValue("1/1/1900"))
            ' Pages is at least 1; for example, 0 pages from the export becomes 1. A DocDate that
            ' is not a date is stored as Nothing.
            Dim doc As New Document With {.DocNum = docNumber, .DocDate = If(IsDate(license.DocDate), CDate(license.DocDate), nullDate),
                                          .RecDateTime = recordDate, .DeptID = deptID, .Consideration = license.Consideration,
                                          .Notes = license.Notes & String.Empty, .CreatorID = 1, .DateCreated = Now, .DateModified = Now,
                                          .DateReturned = nullDate, .DateValidated = nullDate, .Pages = If(license.Pages > 0, license.Pages, 1),
                                          .CustID = 0, .UCCDesc = String.Empty, .ReturnTo = String.Empty, .ReturnAddress1 = String.Empty,
                                          .ReturnAddress2 = String.Empty, .ReturnCity = String.Empty, .ReturnState = String.Empty,
                                          .ReturnZip = String.Empty, .FileNumber = String.Empty, .OldDocNumber = String.Empty, .Paid = 0,
                                          .eVendorID = 0, .ReceivedFrom = String.Empty, .TitleNumber = String.Empty,
                                          .ReleasedBy = String.Empty, .ReceiptID = 0}
            Try
                DataController.Documents.StoreDocument(doc)
            Catch ex As Exception
                WriteLogEntry("Exception occurred writing document " & docNumber & ": " & ex.Message)
                ' When the document cannot be stored, its event logs, instrument and parties are
                ' skipped as well.
                Continue For
            Finally
                mLogWriter.Flush()
            End Try
            ' The new document's id is found by looking its number up again in the department.
            Dim docID As Integer = GetDocID(conDest, docNumber, deptID)

            ' "Converted" is stamped with the current time, while "Created" carries the record
            ' date.
            DataController.EventLogProvider.StoreEventLogs(New List(Of EventLog) From {
                New EventLog With {.Title = "Converted", .Details = "Document " & docNumber & " was converted into Document Pro.",
                                   .ItemType = EventLogItem.Document, .EventDateTime = Now, .UserID = 1, .ItemID = docID, .WorkStation = GetMachineName()},
                New EventLog With {.Title = "Created", .Details = "Document " & docNumber & " created.",
                                   .ItemType = EventLogItem.Document, .EventDateTime = recordDate, .UserID = 1, .ItemID = docID, .WorkStation = GetMachineName()}})

            ' The instrument is looked up for every row. It is created only the first time it is
            ' missing and then read back for its id.
            Dim instID As Integer = GetInstIDByCode(conDest, "MARRIAGE LIC")
            If instID = 0 Then
                DataController.Instruments.StoreInstrument(New Instrument With {.Name = "MARRIAGE LIC", .Code = "MARRIAGE LIC", .BookTypeID = 0, .Party1 = String.Empty, .Party2 = String.Empty})
                WriteLogEntry(docNumber & "> Instrument not found. Added new instrument using code MARRIAGE LIC for the name and code fields.")
                instID = GetInstIDByCode(conDest, "MARRIAGE LIC")
            End If
            DataController.DocumentInstruments.StoreDocumentInstrument(New DocumentInstrument With {.DocumentId = docID, .InstrumentId = instID, .Book = String.Empty, .Page = String.Empty})

            ' Grantors are stored first, then grantees, each tied to the new document. A failed
            ' party is logged by name and the rest are still stored.
            For Each party As Party In license.Grantors.Concat(license.Grantees)
                party.DocumentID = docID
                Try
                    DataController.Parties.StoreParty(party)
                Catch ex As Exception
                    WriteLogEntry(docNumber & "> exception occurred writing party record: " & party.PartyName)
                Finally
                    mLogWriter.Flush()
                End Try
            Next
        Next

        cmdSrc.Dispose()
    End Sub

    ''' <summary>
    ''' Marriage license images listed in EXPOBJSPY.TXT whose files are single pages already.
    ''' </summary>
    Public Sub ConvertMarriageLicenseImagesAlt(ByVal conDest As OleDbConnection)
        ' True lets images create their missing documents as marriage licenses.
        ConvertPageImages(conDest, "EXPOBJSPY.TXT", True)
    End Sub

    Public Sub ConvertMilitaryDischarge(ByVal conDest As OleDbConnection)
        ' False means these images are attached only to documents that already exist.
        ConvertPageImages(conDest, "MILITARY.TXT", False)
    End Sub

    Public Sub ConvertBar(ByVal conDest As OleDbConnection)
        ConvertPageImages(conDest, "RECORDBAR.TXT", False)
    End Sub

    Public Sub ConvertMan(ByVal conDest As OleDbConnection)
        ConvertPageImages(conDest, "RECORDMAN.TXT", False)
    End Sub

    ''' <summary>
    ''' Files each single-page image listed in an index of the image folder (ReceivingNumber,
    ''' FileName) as the next page of its document, &lt;doc&gt;-&lt;nnnn&gt;.tif, in a folder of
    ''' the document's record date. A missing document is created as a marriage license when
    ''' createDocuments is set, and is otherwise logged and skipped.
    ''' </summary>
    Private Sub ConvertPageImages(ByVal conDest As OleDbConnection, ByVal indexFile As String, ByVal createDocuments As Boolean)
        Dim conText As New OdbcConnection
        Dim cmdText As New OdbcCommand
        Dim cmdDest As New OleDbCommand
        Dim daText As New OdbcDataAdapter
        Dim dtText As New DataTable

        cmdDest.Connection = conDest
        mWarning = False

        Dim sourcePath As String = Me.txtSrcImages.Text
        ' A trailing backslash is added so that file names can be appended directly.
        If Not sourcePath.EndsWith("\") Then sourcePath &= "\"

        cmdDest.CommandText = "SELECT OptionValue FROM Options WHERE OptionKey = 'resource_path'"
        ' Images are stored under the Images folder of the path kept in the Options table.
        Dim sRscPath As String = cmdDest.ExecuteScalar() & "\Images\"

        Dim DepartmentName As String = Me.cboDepartments.Text & String.Empty
        If String.IsNullOrEmpty(DepartmentName) = True Then
            MessageBox.Show("Please select a department from the list.")
            mWarning = True
            Exit Sub
        End If
        Dim nDeptID As Integer = GetDepartmentID(conDest, DepartmentName)

        ' The index file is read from the image folder itself, which serves as the text driver's
        ' data source.
        conText.ConnectionString = TEXT_CONSTR & sourcePath
        conText.Open()
        cmdText.Connection = conText
        ' Val turns empty or non-numeric text into 0, which means no filter. For example, "1200"
        ' keeps only ReceivingNumber 1200 and above.
        Dim nStartRecNum As Integer = Val(Me.txtReceiving.Text & String.Empty)
        Dim strAdd As String = String.Empty
        If nStartRecNum > 0 Then
            strAdd = " WHERE ReceivingNumber >= ?"
            cmdText.Parameters.AddWithValue("ReceivingNumber", nStartRecNum)
        End If
        ' The sort keeps each document's files next to each other, in file name order, which the
        ' page counting below depends on.
        cmdText.CommandText = "SELECT * FROM " & indexFile & strAdd & " ORDER BY ReceivingNumber, FileName"
        daText.SelectCommand = cmdText
        daText.Fill(dtText)

        Dim strPreviousDocNum As String = String.Empty
        Dim nPage As Integer
        For Each row As DataRow In dtText.Rows
            Dim strFileName As String = CStr(row("FileName"))
            ' Only the part after the last "/" is kept; for example, "x/y/0001.tif" becomes
            ' "0001.tif". A name with no "/" gives LastIndexOf -1 and is kept whole.
            strFileName = strFileName.Substring(strFileName.LastIndexOf("/") + 1)
            Dim strDocNumber As String = row("ReceivingNumber") & String.Empty
            ' Numeric numbers lose their leading zeros; for example, "00123" becomes "123".
            If IsNumeric(strDocNumber) Then strDocNumber = Val(strDocNumber).ToString
            ' The page counter restarts whenever the document number changes.
            If strDocNumber <> strPreviousDocNum Then nPage = 0
            strPreviousDocNum = strDocNumber
            Me.UpdateStatus("Converting images for document " & strDocNumber, False)

            ' A missing file is skipped before nPage is increased, so the pages that are found
            ' stay numbered without gaps.
            If Not File.Exists(sourcePath & strFileName) Then
                Me.WriteLogEntry("Image " & strFileName & " not found")
                Continue For
            End If
            nPage += 1

            Dim nDocID As Integer = GetDocID(conDest, strDocNumber, nDeptID)
            If nDocID = 0 AndAlso createDocuments Then
                Dim receivingNumber As String = row("ReceivingNumber") & String.Empty
                ' This counts every index row with the same raw ReceivingNumber, including rows
                ' whose files are missing. Later rows find the created document through GetDocID,
                ' so it is created only once.
                Dim nPages As Integer = dtText.Rows.Cast(Of DataRow)().Count(Function(r) r("ReceivingNumber") & String.Empty = receivingNumber)
                nDocID = AddMarriageLicenseDocument(conDest, strDocNumber, nDeptID, nPages)
            End If
            ' Still 0 when creation is turned off or did not yield a document.
            If nDocID = 0 Then
                Me.WriteLogEntry(strDocNumber & "> no document found for image " & strFileName)
                Continue For
            End If

            ' The record date is formatted with escaped backslashes to give
            ' Department\yyyy\MMM\dd, for example ...\2003\Mar\05 under an English culture.
            Dim relativeFilePath As String = DepartmentName & "\" & Format(GetRecordDate(conDest, nDocID), "yyyy\\MMM\\dd")
            Dim newFilePath As String = sRscPath & relativeFilePath
            If Directory.Exists(newFilePath) = False Then Directory.CreateDirectory(newFilePath)
            ' Page numbers are padded to four digits; for example, document 123, page 7 becomes
            ' "123-0007.tif".
            Dim strNewFileName As String = String.Format("{0}-{1}.tif", strDocNumber, nPage.ToString.PadLeft(4, "0"c))
            Try
                ' The file is moved, not copied, so a later run reports it as not found. If the
                ' move throws, no image row is stored, but that page number stays used.
                File.Move(sourcePath & strFileName, newFilePath & "\" & strNewFileName)
                DataController.Images.StoreImage(New Image() With {.DocID = nDocID, .RelativePath = relativeFilePath, .FileName = strNewFileName, .PageNumber = nPage})
            Catch exc As Exception
                Me.WriteLogEntry(strNewFileName & " exception occurred working with image: " & exc.Message)
            End Try
        Next

        ' The text connection opened above is closed and disposed here.
        cmdText.Dispose()
        conText.Close()
        conText.Dispose()
    End Sub

End Class
