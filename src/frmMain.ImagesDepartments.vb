Imports System.IO
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports ConversionStorage
Imports ConversionStorage.Domain

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Constants "
    Private Const SQL_CONSTR As String = "Provider=SQLOLEDB.1;Persist Security Info=False;Integrated Security=SSPI;Initial Catalog=[database];Data Source=[server];"
    Private Const TEXT_CONSTR As String = "Driver={Microsoft Text-Treiber (*.txt; *.csv)};dbq="
#End Region

#Region " Private Member Variables "
    Private mSchemaFile As FileStream
    Private mSchemaWriter As StreamWriter
#End Region

#Region " Controls "
#End Region

#Region " Properties "
#End Region

#Region " Methods "

#Region " Conversion Methods "

    ''' <summary>
    ''' Splits each multi-page license image listed in EXPOBJSPY.TXT into TIFF pages. It creates the
    ''' document, event logs and instrument on the first page, then files each page by the
    ''' document's record date.
    ''' </summary>
    Public Sub ConvertMarriageLicenseImages(ByVal conDest As OleDbConnection)
        Dim conText As OdbcConnection = New OdbcConnection
        Dim cmdText As OdbcCommand = New OdbcCommand
        Dim cmdDest As OleDbCommand = New OleDbCommand
        Dim daText As OdbcDataAdapter = New OdbcDataAdapter
        Dim dtText As DataTable = New DataTable

        cmdDest.Connection = conDest

        'Clear the warning flag.
        mWarning = False

        'Begin converting the images.
        'Pull all the records that have image names listed in them.
        Dim sourcePath As String = Me.txtSrcImages.Text
        ' The trailing backslash lets file names be appended directly to the path.
        If Not sourcePath.EndsWith("\") Then sourcePath &= "\"

        ' Create the encoder.
        Dim encoder As New Atalasoft.Imaging.Codec.TiffEncoder(CType(2, Atalasoft.Imaging.Codec.TiffCompression))

        ' Define the path to the text file
        conText.ConnectionString = TEXT_CONSTR & sourcePath
        conText.Open()
        cmdText.Connection = conText

        Dim imageCounter As Integer = 0

        'Get the resource path from the database and define the doc type.
        Dim strSQL As String = Nothing
        strSQL = "SELECT OptionValue FROM Options WHERE OptionKey = 'resource_path'"
        cmdDest.CommandText = strSQL
        ' ExecuteScalar returns Nothing when the option is missing, and the path is then just
        ' "\Images\".
        Dim sRscPath As String = cmdDest.ExecuteScalar() & "\Images\"

        ' Appending String.Empty turns Nothing into "" so the empty check below catches it.
        Dim DepartmentName As String = Me.cboDepartments.Text & String.Empty
        If String.IsNullOrEmpty(DepartmentName) = True Then
            MessageBox.Show("Please select a department from the list.")
            mWarning = True
            conText.Close()
            Exit Sub
        End If
        Dim nDeptID As Integer
        nDeptID = GetDepartmentID(conDest, DepartmentName)

        'Check for a starting receiving number
        Dim nStartRecNum As Integer = Val(Me.txtReceiving.Text & String.Empty)
        Dim strAdd As String = String.Empty

        If nStartRecNum > 0 Then
            strAdd = " WHERE ReceivingNumber >= '" & nStartRecNum & "'"
        End If

        'Loop through the selected records and find the associated image.
        strSQL = "SELECT * FROM EXPOBJSPY.TXT " & strAdd & " ORDER BY ReceivingNumber, FileName"
        cmdText.CommandText = strSQL
        daText.SelectCommand = cmdText
        daText.Fill(dtText)

        Dim strTempPath As String = Nothing
        Dim strPreviousDocNumber As String = String.Empty

        For Each row As Object In dtText.Rows
            'Build the file path and name.
            Dim strFileName As String = CStr(row("FileName"))

            ' Keeps only the part after the last "/"; with no "/" LastIndexOf gives -1 and the
            ' whole name is kept. Example: "img/0001/ABC.TIF" becomes "ABC.TIF".
            strFileName = strFileName.Substring(strFileName.LastIndexOf("/") + 1, strFileName.Length - (strFileName.LastIndexOf("/") + 1))

            Dim strDocNumber As String = String.Empty
            If IsNumeric(row("ReceivingNumber")) = True Then
                ' Val drops leading zeros from numeric receiving numbers, so "00123" becomes
                ' "123". Document numbers and page file names use that form.
                strDocNumber = Val(row("ReceivingNumber") & String.Empty)
            Else
                strDocNumber = row("ReceivingNumber")
            End If
            Me.UpdateStatus("Searching for image file on doc " & strDocNumber, False)

            Dim plainName As String = Nothing
            If File.Exists(sourcePath & strFileName) Then
                Dim nDocID As Integer
                Dim FileDate As Date
                Dim picInfo As New FileInfo(sourcePath & strFileName)
                plainName = strDocNumber

                Dim imageSrc As New Atalasoft.Imaging.FileSystemImageSource(sourcePath & strFileName, True)
                ' imageCounter holds the pages filed from the document's earlier files, so the
                ' pages of a second file with the same receiving number follow them.
                If strDocNumber <> strPreviousDocNumber Then imageCounter = 0
                strPreviousDocNumber = strDocNumber
                Dim imageCount As Integer = imageCounter

                ' Loop through the images in the image source file.
                While imageSrc.HasMoreImages()
                    ' Count the images.
                    imageCount += 1

                    ' Acquire the next image from the source.
                    Dim pageFileName As String = String.Format("{0}-{1}.tif", plainName, imageCount.ToString.PadLeft(4, "0"c))
                    Dim image As Atalasoft.Imaging.AtalaImage = imageSrc.AcquireNext()

                    ' Save the image as a TIFF file.
                    strTempPath = sourcePath & "TEMP\"
                    If Directory.Exists(strTempPath) = False Then
                        Directory.CreateDirectory(strTempPath)
                    End If

                    image.Save(strTempPath & pageFileName, encoder, Nothing)

                    ' Release the image.
                    imageSrc.Release(image)
                End While

                ' The document lookup runs once per page. Only the first page creates the document
                ' and later pages find it. If StoreDocument failed, the id is still 0 and the next
                ' page tries to create it again.
                For nCount As Integer = imageCounter + 1 To imageCount
                    Dim strSeqNum As String = nCount.ToString.PadLeft(4, "0")
                    Dim strNewFileName As String = String.Format("{0}-{1}.tif", plainName, strSeqNum)

                    'Add image record
                    'Check for existing doc
                    nDocID = GetDocID(conDest, strDocNumber, nDeptID)

                    'If the doc does not exist, add it.
                    If nDocID = 0 Then nDocID = AddMarriageLicenseDocument(conDest, strDocNumber, nDeptID, imageCount)

                    ' Without a document the pages are filed under the 1900\Jan\01 folder.
                    If nDocID > 0 Then
                        FileDate = GetRecordDate(conDest, nDocID)
                    Else
                        FileDate = DateValue("1/1/1900")
                    End If
                    ' Month folders use the abbreviated month name.
                    Dim relativeFilePath As String = DepartmentName & "\" & Format(FileDate, "yyyy\\MMM\\dd")
                    Dim newFilePath As String = sRscPath & relativeFilePath
                    If Directory.Exists(newFilePath) = False Then
                        Directory.CreateDirectory(newFilePath)
                    End If

                    Dim tempFolder As DirectoryInfo = New DirectoryInfo(strTempPath)
                    ' The whole TEMP folder is searched for each page. A page with no matching
                    ' file gets no image row and no log entry.
                    For Each tempImage As FileInfo In tempFolder.GetFiles("*.*", SearchOption.TopDirectoryOnly)
                        Me.UpdateStatus("Converting images for document " & strDocNumber, False)
                        If tempImage.Name = (strNewFileName) Then
                            Try
                                File.Move(tempImage.FullName, newFilePath & "\" & strNewFileName)
                                Dim newImage = New Image() With {.DocID = nDocID, .RelativePath = relativeFilePath, .FileName = strNewFileName, .PageNumber = nCount}
                                DataController.Images.StoreImage(newImage)
                            Catch exc As Exception
                                'Image could not be converted.  Log the error.
                                Me.WriteLogEntry(strNewFileName & " exception occurred working with image: " & exc.Message)
                            End Try
                            Exit For
                        End If
                    Next
                Next
                imageCounter = imageCount
            Else
                Me.WriteLogEntry("Image " & strFileName & " not found")
            End If
        Next

        cmdText.Dispose()
        conText.Close()
        conText.Dispose()

    End Sub

    ''' <summary>
    ''' Creates a marriage license document with its event logs and its MARRIAGE LIC instrument,
    ''' and returns its id, 0 when it could not be stored.
    ''' </summary>
    Private Function AddMarriageLicenseDocument(ByVal conDest As OleDbConnection, ByVal strDocNumber As String, ByVal nDeptID As Integer, ByVal imageCount As Integer) As Integer
        Dim nDocID As Integer
        Dim dtCreatedDate As Date = Now.Date + Now.TimeOfDay
        Dim dtModDate As Date = Now.Date + Now.TimeOfDay
        Dim nVersion As Integer = 1

        Dim nullDate As Date?
        ' Pages can be set here because the caller has already counted every page.
        Dim doc As New Document With {.DocNum = strDocNumber, .DocDate = nullDate, .RecDateTime = DateValue("1/1/1900"), _
                                      .DeptID = nDeptID, .Consideration = 0.0, .Notes = String.Empty, _
                                      .CreatorID = 1, .DateCreated = dtCreatedDate, _
                                      .DateModified = dtModDate, .DateReturned = nullDate, _
                                      .DateValidated = nullDate, .Pages = imageCount, .CustID = 0, _
                                      .UCCDesc = String.Empty, .ReturnTo = String.Empty, _
                                      .ReturnAddress1 = String.Empty, .ReturnAddress2 = String.Empty, _
                                      .ReturnCity = String.Empty, .ReturnState = String.Empty, _
                                      .ReturnZip = String.Empty, .FileNumber = String.Empty, _
                                      .OldDocNumber = String.Empty, .Paid = 0.0, _
                                      .eVendorID = 0, .ReceivedFrom = String.Empty, _
                                      .TitleNumber = String.Empty, .ReleasedBy = String.Empty, .ReceiptID = 0}
        Try
            DataController.Documents.StoreDocument(doc)
        Catch exc As Exception
            Me.WriteLogEntry("Exception occurred writing document " & strDocNumber & ": " & exc.Message)
            Return 0
        Finally
            ' Flushing in Finally keeps the log entry even when the store throws.
            ' mLogWriter must already be open before this method runs.
            mLogWriter.Flush()
        End Try

        'Double-Check the existance of the document and log accordingly.
        nDocID = GetDocID(conDest, strDocNumber, nDeptID)
        Dim lstLogs As New List(Of EventLog)
        Dim eventLogConverted = New EventLog() With {.Title = "Converted", _
                                      .Details = String.Concat("Document ", strDocNumber, " was converted into Document Pro."), _
                                      .ItemType = EventLogItem.Document, .EventDateTime = Now.ToLongTimeString & " " & Now.ToShortDateString, _
                                      .UserID = 1, .ItemID = nDocID, .WorkStation = GetMachineName()}
        lstLogs.Add(eventLogConverted)

        Dim eventLogCreated = New EventLog() With {.Title = "Created", _
                                      .Details = String.Concat("Document ", strDocNumber, " created."), _
                                      .ItemType = EventLogItem.Document, .EventDateTime = DateValue("1/1/1900"), _
                                      .ItemID = nDocID, .UserID = 1, .WorkStation = GetMachineName()}
        lstLogs.Add(eventLogCreated)

        If nVersion > 1 Then
            Dim eventLogModified = New EventLog() With {.Title = "Modified", _
                                      .Details = String.Concat("Document ", strDocNumber, " was modified."), _
                                      .ItemType = EventLogItem.Document, .EventDateTime = dtCreatedDate, _
                                      .ItemID = nDocID, .UserID = 1, _
                                      .WorkStation = String.Empty}
            lstLogs.Add(eventLogModified)
        End If

        DataController.EventLogProvider.StoreEventLogs(lstLogs)

        Dim nInstID As Integer = GetInstIDByCode(conDest, "MARRIAGE LIC")
        Dim docInst = New DocumentInstrument() With {.DocumentId = nDocID, .InstrumentId = nInstID, .Book = String.Empty, .Page = String.Empty}
        DataController.DocumentInstruments.StoreDocumentInstrument(docInst)
        Return nDocID
    End Function

    ''' <summary>
    ''' Walks every subfolder of the source path, reads each .000 index as delimited text, and moves
    ''' the listed TIFFs into date folders taken from the Created column.
    ''' </summary>
    Public Sub ConvertImages(ByVal conDest As OleDbConnection)
        Dim conText As OdbcConnection = New OdbcConnection
        Dim cmdText As OdbcCommand = New OdbcCommand
        Dim cmdDest As OleDbCommand = New OleDbCommand
        Dim daText As OdbcDataAdapter = New OdbcDataAdapter
        Dim dtText As DataTable = New DataTable

        cmdDest.Connection = conDest

        'Clear the warning flag.
        mWarning = False

        'Begin converting the images.
        'Pull all the records that have image names listed in them.
        Dim sourcePath As String = txtSrcImages.Text
        If Not sourcePath.EndsWith("\") Then sourcePath &= "\"

        'Get the resource path from the database and define the doc type.
        Dim strSQL As String = Nothing
        strSQL = "SELECT OptionValue FROM Options WHERE OptionKey = 'resource_path'"
        cmdDest.CommandText = strSQL
        Dim sRscPath As String = cmdDest.ExecuteScalar() & "\Images\"

        Dim DepartmentName As String = Me.cboDepartments.Text & String.Empty
        If String.IsNullOrEmpty(DepartmentName) = True Then
            MessageBox.Show("Please select a department from the list.")
            mWarning = True
            Exit Sub
        End If
        Dim nDeptID As Integer
        nDeptID = GetDepartmentID(conDest, DepartmentName)

        'Loop through the selected records and find the associated image.
        Dim c1RootDirectory As DirectoryInfo = New DirectoryInfo(sourcePath)
        ' GetDirectories returns subfolders only, so index files sitting directly in the source
        ' folder are not processed.
        For Each c1Directory As DirectoryInfo In c1RootDirectory.GetDirectories("*", SearchOption.AllDirectories)   'If this directory has any C1 files, create the relative schema file
            Dim strPath As String = c1Directory.FullName

            ' The text connection points at the current folder, which must also hold the
            ' Schema.ini for its file.
            conText.ConnectionString = TEXT_CONSTR & strPath
            conText.Open()
            cmdText.Connection = conText

            For Each txtFile As FileInfo In c1Directory.GetFiles("*.000", SearchOption.TopDirectoryOnly)
                Dim strFileName As String = txtFile.Name
                ' Keeps the name up to the first dot and appends "txt", so "ABC.000" becomes
                ' "ABC.txt" and "A.B.000" becomes "A.txt".
                strFileName = Microsoft.VisualBasic.Left(strFileName, strFileName.IndexOf(".") + 1) & "txt"

                ' Schema.ini is recreated with FileMode.Create for every .000 file, so it only
                ' ever holds the section for the current file. It must be written before the query
                ' below runs.
                Dim strSchema As String = String.Concat("[", strFileName, "]", vbCrLf)
                strSchema &= "Format=Delimited(,)" & vbCrLf
                strSchema &= "TextDelimiter=""" & vbCrLf
                ' There is no header row. Column names come from the Col entries, and every column
                ' is Text so the driver does not guess types.
                strSchema &= "ColNameHeader=False" & vbCrLf
                strSchema &= "Col1=Field1 Text" & vbCrLf
                strSchema &= "Col2=Field2 Text" & vbCrLf
                strSchema &= "Col3=DocNumber Text" & vbCrLf
                strSchema &= "Col4=Field4 Text" & vbCrLf
                strSchema &= "Col5=Book Text" & vbCrLf
                strSchema &= "Col6=Field6 Text" & vbCrLf
                strSchema &= "Col7=Page Text" & vbCrLf
                strSchema &= "Col8=Field8 Text" & vbCrLf
                strSchema &= "Col9=Field9 Text" & vbCrLf
                strSchema &= "Col10=Field10 Text" & vbCrLf
                strSchema &= "Col11=Field11 Text" & vbCrLf
                strSchema &= "Col12=Field12 Text" & vbCrLf
                strSchema &= "Col13=Field13 Text" & vbCrLf
                strSchema &= "Col14=Field14 Text" & vbCrLf
                strSchema &= "Col15=Field15 Text" & vbCrLf
                strSchema &= "Col16=Field16 Text" & vbCrLf
                strSchema &= "Col17=Created Text" & vbCrLf
                strSchema &= "Col18=FileName Text" & vbCrLf & vbCrLf

                ' Write the schema file
                mSchemaFile = New FileStream(strPath & "\Schema.ini", FileMode.Create)
                mSchemaWriter = New StreamWriter(mSchemaFile)
                mSchemaWriter.Write(strSchema)
                mSchemaWriter.Flush()
                mSchemaWriter.Close()

                ' The .000 index is copied to a .txt so the text driver can read it. A .txt that
                ' already exists is kept as it is.
                If Not File.Exists(strPath & "\" & strFileName) Then txtFile.CopyTo(strPath & "\" & strFileName)

                'Check for a starting receiving number
                ' DocNumber is declared Text in Schema.ini, so rows below the start are skipped by
                ' their numeric value in the loop below, not compared as text in the query.
                Dim nStartRecNum As Integer = Val(Me.txtReceiving.Text & String.Empty)

                ' The table is reused for each index file. Clear drops the rows and keeps the
                ' columns.
                dtText.Clear()
                ' The order by DocNumber keeps each document's pages together, and the page
                ' counter restarts whenever the doc number changes. Page numbers depend on this
                ' order.
                strSQL = "SELECT * FROM " & strFileName & " ORDER BY DocNumber, FileName, Book, Page"
                cmdText.CommandText = strSQL
                daText.SelectCommand = cmdText
                daText.Fill(dtText)

                Dim strPreviousDocNum As String
                Dim nDocID, nCount As Integer
                For Each row As Object In dtText.Rows
                    If Val(row("DocNumber") & String.Empty) < nStartRecNum Then Continue For
                    'Build the file path and name.
                    Dim strImageFileName As String = CStr(row("FileName"))

                    Dim strDocNumber As String = String.Empty
                    If IsNumeric(row("DocNumber")) = True Then
                        strDocNumber = Val(row("DocNumber") & String.Empty)
                    Else
                        strDocNumber = row("DocNumber")
                    End If
                    If strDocNumber <> strPreviousDocNum Then
                        nCount = 0
                    End If
                    'Check for existing doc
                    nDocID = GetDocID(conDest, strDocNumber, nDeptID)

                    'Add to the image counter and build the new file name.
                    nCount = nCount + 1
                    Dim strNewFileName As String = strDocNumber & "-" & nCount.ToString.PadLeft(4, "0") & ".tif"

                    'Copy the new image to the tiff directories.
                    Dim docFolder As DirectoryInfo = New DirectoryInfo(strPath)
                    Dim CreateDate As String = row("Created") & String.Empty
                    If CreateDate.Length >= 8 Then
                        ' Created is expected as yyyyMMdd, for example "20140305" becomes
                        ' "2014-03-05". A shorter value is left as it is.
                        CreateDate = Microsoft.VisualBasic.Left(CreateDate, 4) & "-" & CreateDate.Substring(4, 2) & "-" & Microsoft.VisualBasic.Right(CreateDate, 2)
                    End If
                    ' A value that is not a date files the page under 1900\Jan\01.
                    Dim fileDate As Date = DateValue("1/1/1900")
                    If IsDate(CreateDate) Then
                        fileDate = DateValue(CreateDate)
                    Else
                        Me.WriteLogEntry(strDocNumber & "> Invalid created date " & CreateDate & ". Defaulting to 1/1/1900.")
                    End If
                    ' Month folders use the abbreviated month name.
                    Dim relativeFilePath As String = DepartmentName & "\" & Format(fileDate, "yyyy\\MMM\\dd")
                    Dim strNewPath As String = sRscPath & relativeFilePath
                    If Directory.Exists(strNewPath) = False Then
                        Directory.CreateDirectory(strNewPath)
                    End If
                    For Each docFile As FileInfo In docFolder.GetFiles("*.TIF", SearchOption.TopDirectoryOnly)
                        Me.UpdateStatus("Converting images for document " & strDocNumber, False)
                        If docFile.Name = (strImageFileName) Then
                            Try
                                File.Move(docFile.FullName, strNewPath & "\" & strNewFileName)
                                Dim newImage = New Image() With {.DocID = nDocID, .RelativePath = relativeFilePath, .FileName = strNewFileName, .PageNumber = nCount}
                                DataController.Images.StoreImage(newImage)

                            Catch exc As Exception
                                'Image could not be converted.  Log the error.
                                Me.WriteLogEntry(strNewFileName & " exception occurred working with image: " & exc.Message)
                            End Try
                            Exit For
                        End If
                    Next
                    strPreviousDocNum = strDocNumber
                Next
            Next
            cmdText.Dispose()
            conText.Close()
            conText.Dispose()
        Next
    End Sub

    Public Sub LoadDepartments()
        Dim conDest As OleDbConnection = New OleDbConnection
        Dim cmdDest As OleDbCommand = New OleDbCommand
        Dim dr As OleDbDataReader

        Dim server As String = Me.txtDestSql.Text
        Dim database As String = Me.txtDestDatabase.Text
        ' The server and database placeholders in SQL_CONSTR are replaced with the text box
        ' values.
        Dim strConn As String = SQL_CONSTR.Replace("[server]", server)
        strConn = strConn.Replace("[database]", database)

        conDest.ConnectionString = strConn
        conDest.Open()
        cmdDest.Connection = conDest

        Dim strSQL As String = "SELECT DeptName FROM Departments ORDER BY DeptName"
        cmdDest.CommandText = strSQL
        dr = cmdDest.ExecuteReader()
        cboDepartments.Items.Clear()
        ' The blank first entry leaves no department chosen until the user picks one.
        cboDepartments.Items.Add("")

        While dr.Read()
            ' Appending "" turns a DBNull name into an empty string.
            cboDepartments.Items.Add(dr("DeptName") & "")
        End While

        dr.Close()
        conDest.Close()

    End Sub
#End Region

#Region " Citrix Publishing Methods "
#End Region

#End Region

#Region " Events "

#Region " Control Events "
    Private Sub txtDestDatabase_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDestDatabase.Leave
        Try
            ' Any failure to connect or read the departments is discarded.
            LoadDepartments()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnImageBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImageBrowse.Click
        Dim dr As DialogResult = Me.dlgFolder.ShowDialog

        If dr = Windows.Forms.DialogResult.OK Then
            Me.txtSrcImages.Text = dlgFolder.SelectedPath
        End If
    End Sub

    Private Sub chkParcel_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkParcel.CheckedChanged
    End Sub

#End Region

#End Region

End Class
