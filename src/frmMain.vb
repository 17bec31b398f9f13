Imports System
Imports System.IO
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports ConversionStorage
Imports Atalasoft.Imaging

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents grpSource As System.Windows.Forms.GroupBox
    Friend WithEvents txtLog As System.Windows.Forms.TextBox
    Friend WithEvents txtSrcData As System.Windows.Forms.TextBox
    Friend WithEvents btnLog As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnSrcBrowse As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents grpDest As System.Windows.Forms.GroupBox
    Friend WithEvents txtDestDatabase As System.Windows.Forms.TextBox
    Friend WithEvents cboDepartments As System.Windows.Forms.ComboBox
    Friend WithEvents txtDestSql As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents linkSaveSettings As System.Windows.Forms.LinkLabel
    Friend WithEvents grpAreas As System.Windows.Forms.GroupBox
    Friend WithEvents chkParcel As System.Windows.Forms.CheckBox
    Friend WithEvents chkRelated As System.Windows.Forms.CheckBox
    Friend WithEvents chkPartyAddress As System.Windows.Forms.CheckBox
    Friend WithEvents chkNames As System.Windows.Forms.CheckBox
    Friend WithEvents chkLegal As System.Windows.Forms.CheckBox
    Friend WithEvents chkDocs As System.Windows.Forms.CheckBox
    Friend WithEvents chkCust As System.Windows.Forms.CheckBox
    Friend WithEvents chkSubdiv As System.Windows.Forms.CheckBox
    Friend WithEvents chkInst As System.Windows.Forms.CheckBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnConvert As System.Windows.Forms.Button
    Friend WithEvents dlgFolder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents chkImg As System.Windows.Forms.CheckBox
    Friend WithEvents gbImages As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents radMove As System.Windows.Forms.RadioButton
    Friend WithEvents radCopySkip As System.Windows.Forms.RadioButton
    Friend WithEvents radCopy As System.Windows.Forms.RadioButton
    Friend WithEvents txtDocNumber As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents gbConvert As System.Windows.Forms.GroupBox
    Friend WithEvents btnImageBrowse As System.Windows.Forms.Button
    Friend WithEvents txtSrcImages As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents chkUccNotes As System.Windows.Forms.CheckBox
    Friend WithEvents chkUccConsideration As System.Windows.Forms.CheckBox
    Friend WithEvents chkUccCollateral As System.Windows.Forms.CheckBox
    Friend WithEvents chkUCCDebtor As System.Windows.Forms.CheckBox
    Friend WithEvents chkUccDocs As System.Windows.Forms.CheckBox
    Friend WithEvents chkUccInst As System.Windows.Forms.CheckBox
    Friend WithEvents chkUCCSecured As System.Windows.Forms.CheckBox
    Friend WithEvents chkReceipt As System.Windows.Forms.CheckBox
    Friend WithEvents chkML As System.Windows.Forms.CheckBox
    Friend WithEvents txtReceiving As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtRows As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents chkMLImages As System.Windows.Forms.CheckBox
    Friend WithEvents chkMLImagesAlt As System.Windows.Forms.CheckBox
    Friend WithEvents chkMil As System.Windows.Forms.CheckBox
    Friend WithEvents chkMan As System.Windows.Forms.CheckBox
    Friend WithEvents chkBar As System.Windows.Forms.CheckBox

    Sub WriteLogEntry(ByVal msg As String)
        ' Once the writer is closed, CanWrite turns false, so later entries are dropped quietly
        ' instead of throwing.
        If mLogFile.CanWrite Then mLogWriter.WriteLine(msg)
    End Sub

    Sub UpdateStatus(ByVal Message As String, Optional ByVal Force As Boolean = False)
        ' Refreshes the label at most once per second unless Force is set. For example, calls
        ' every 0.2 s show only every fifth message. DoEvents keeps the window painting while the
        ' conversion runs on the UI thread.
        If (mLastUpdate.AddSeconds(1) <= Now() Or Force) Then
            Me.lblStatus.Text = Message
            Application.DoEvents()
            mLastUpdate = Now()
        End If
    End Sub

    ''' <summary>
    ''' One switch covers the source, destination and area groups, the save link, the document
    ''' number box and the Convert button.
    ''' </summary>
    Sub SetFormState(ByVal Enabled As Boolean)
        Me.grpSource.Enabled = Enabled
        Me.grpDest.Enabled = Enabled
        Me.grpAreas.Enabled = Enabled
        Me.linkSaveSettings.Enabled = Enabled
        Me.txtDocNumber.Enabled = Enabled
        btnConvert.Enabled = Enabled
    End Sub

    Sub SaveSettings()
        My.Settings.SourceData = txtSrcData.Text
        My.Settings.DestServer = txtDestSql.Text
        My.Settings.DestDatabase = txtDestDatabase.Text
        My.Settings.LogFolder = txtLog.Text
        My.Settings.ImageFolder = txtSrcImages.Text
        My.Settings.Save()

        ' This confirmation appears after My.Settings.Save returns.
        MessageBox.Show("Server settings were successfully saved", "Settings Saved", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Sub LoadSettings()
        txtSrcData.Text = My.Settings.SourceData
        txtDestSql.Text = My.Settings.DestServer
        txtDestDatabase.Text = My.Settings.DestDatabase
        txtLog.Text = My.Settings.LogFolder
        txtSrcImages.Text = My.Settings.ImageFolder
    End Sub

    Private Sub linkSaveSettings_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkSaveSettings.LinkClicked
        SaveSettings()
    End Sub

    Function SqlSafe(ByVal o As Object) As String
        ' Concatenating with "" turns Nothing into an empty string, so Replace is never called on
        ' a null.
        Dim s As String = o & ""
        ' Doubles each single quote for use inside a SQL string literal. For example, O'Neil
        ' becomes O''Neil.
        Return s.Replace("'", "''")
    End Function

    Private Sub btnSrcBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSrcBrowse.Click
        If dlgFolder.ShowDialog = DialogResult.OK Then
            txtSrcData.Text = dlgFolder.SelectedPath
        End If
    End Sub

    Private Sub btnLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLog.Click
        If dlgFolder.ShowDialog = DialogResult.OK Then
            txtLog.Text = dlgFolder.SelectedPath
        End If
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadSettings()
        ' Departments are loaded only when a destination database name has been saved.
        If Me.txtDestDatabase.Text <> "" Then
            LoadDepartments()
        End If

        ' Network-deployed installs show the deployment version. Other installs show the
        ' assembly's product version.
        If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed Then
            Me.lblVersion.Text = "Version " & System.Deployment.Application.ApplicationDeployment.CurrentDeployment.CurrentVersion.ToString
        Else
            Me.lblVersion.Text = "Version " & Application.ProductVersion
        End If

    End Sub

    Private Sub btnConvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConvert.Click
        Convert()
        ' "Done" appears only when no step raised mWarning.
        If Not mWarning Then MessageBox.Show("Done")
    End Sub

    Sub Convert()
        Dim cn_SourceText As New System.Data.Odbc.OdbcConnection
        Dim cn_SourceSql As New System.Data.Odbc.OdbcConnection
        Dim cn_Dest As New System.Data.OleDb.OleDbConnection

        Dim strSourceText As String
        Dim strSourceImages As String
        Dim strSourceSql As String
        Dim strDest As String
        Dim strDestSql As String
        Dim strLogFolder As String

        strSourceText = txtSrcData.Text
        strSourceImages = txtSrcImages.Text
        strSourceSql = txtDestSql.Text
        strDest = txtDestDatabase.Text
        strLogFolder = txtLog.Text

        ' Fills the [database] and [server] placeholders. The server name is the text typed in
        ' txtDestSql.
        strDestSql = Replace(Replace(SQL_CONSTR, "[database]", strDest), "[server]", strSourceSql)

        'Setup defaults based on text boxes
        If Not strSourceText.EndsWith("\") Then strSourceText = strSourceText & "\"
        ' Both folders must end in a backslash because file names and the text connection string
        ' are appended directly.
        If Not strLogFolder.EndsWith("\") Then strLogFolder = strLogFolder & "\"

        Me.Cursor = Cursors.WaitCursor

        ' Controls stay disabled for the whole run because DoEvents in UpdateStatus still
        ' processes clicks. Otherwise a second Convert could start on top of this one.
        SetFormState(False)
        Try
            ' Append mode creates log.txt if it is missing and keeps entries from earlier runs. The
            ' folder itself must already exist.
            mLogFile = New FileStream(strLogFolder & "log.txt", FileMode.Append)
            mLogWriter = New StreamWriter(mLogFile)
            WriteLogEntry("Begin conversion [" & Now().ToShortDateString & " " & Now().ToLongTimeString & "]")

            ' Open Connection
            cn_SourceText.ConnectionString = TEXT_CONSTR & strSourceText
            ' The text connection reads from the source data folder.
            cn_SourceText.Open()
            cn_Dest.ConnectionString = strDestSql
            cn_Dest.Open()

            ' ConversionStorage receives the same server and database so it can open its own
            ' connections.
            ConversionStorage.DataController.CreateConnectionString(strSourceSql, strDest)

            If chkInst.Checked Then
                WriteLogEntry("Converting instruments...")
                ConvertInstruments(cn_SourceText, cn_Dest)
            End If
            If chkSubdiv.Checked Then
                WriteLogEntry("Converting subdivisions...")
                ConvertCitiesAndSubs(cn_SourceText, cn_Dest)
            End If
            If chkCust.Checked Then
                WriteLogEntry("Converting customers...")
                ConvertCustomers(cn_SourceText, cn_Dest)
            End If
            If chkDocs.Checked Then
                WriteLogEntry("Converting documents...")
                'Only converts documents
                ConvertDocs(cn_SourceText, cn_Dest)

            End If
            ' From here on, each step is skipped once mWarning is set by an earlier step. Instruments,
            ' subdivisions, customers, documents and assessor numbers run whether or not it is set.
            If chkLegal.Checked AndAlso Not mWarning Then
                WriteLogEntry("Converting legals...")
                ConvertLegals(cn_SourceText, cn_Dest)

            End If
            If chkNames.Checked AndAlso Not mWarning Then
                WriteLogEntry("Converting parties...")
                ConvertParties(cn_SourceText, cn_Dest)
            End If
            If chkPartyAddress.Checked AndAlso Not mWarning Then
                WriteLogEntry("Converting party adresses...")
                ConvertPartyAddresses(cn_SourceText, cn_Dest)
            End If
            If chkRelated.Checked AndAlso Not mWarning Then
                WriteLogEntry("Converting related docs...")
                ConvertRelatedDocs(cn_SourceText, cn_Dest)
            End If
            ' This step is not gated on mWarning, unlike its neighbours.
            If chkParcel.Checked Then
                WriteLogEntry("Converting assessor numbers...")
                ConvertAssessorNumbers(cn_SourceText, cn_Dest)
            End If
            If chkUccInst.Checked AndAlso Not mWarning Then
                WriteLogEntry("Converting UCC instrument types...")
                ConvertUCCInstruments(cn_SourceText, cn_Dest)
            End If
            If chkUccDocs.Checked AndAlso Not mWarning Then
                WriteLogEntry("Converting UCC documents...")
                ConvertUCCDocs(cn_SourceText, cn_Dest)
            End If
            If chkUCCDebtor.Checked AndAlso Not mWarning Then
                WriteLogEntry("Converting Debtors...")
                ConvertUCCDebtors(cn_SourceText, cn_Dest)
            End If
            If chkUCCSecured.Checked AndAlso Not mWarning Then
                WriteLogEntry("Converting Secured Parties...")
                ConvertUCCSecured(cn_SourceText, cn_Dest)
            End If
            If chkUccCollateral.Checked AndAlso Not mWarning Then
                WriteLogEntry("Converting UCC Collateral...")
                ConvertUccCollateral(cn_SourceText, cn_Dest)
            End If
            If chkUccConsideration.Checked AndAlso Not mWarning Then
                WriteLogEntry("Converting UCC Consideration...")
                ConvertUccConsideration(cn_SourceText, cn_Dest)
            End If
            If chkUccNotes.Checked AndAlso Not mWarning Then
                WriteLogEntry("Converting UCC Notes...")
                ConvertUCCDocNotes(cn_SourceText, cn_Dest)
            End If
            If chkReceipt.Checked AndAlso Not mWarning Then
                WriteLogEntry("Converting receipt info...")
                ' Receipts, images and the later image steps read nothing from the text source and
                ' take only the destination connection.
                ConvertReceipts(cn_Dest)
            End If
            If chkML.Checked AndAlso Not mWarning Then
                WriteLogEntry("Converting marriage licenses...")
                ConvertMarriageLicenses(cn_SourceText, cn_Dest)
            End If
            If chkImg.Checked AndAlso Not mWarning Then
                WriteLogEntry("Converting images...")
                ConvertImages(cn_Dest)
            End If

            If chkMLImages.Checked AndAlso Not mWarning Then
                WriteLogEntry("Converting marriage license images...")
                ConvertMarriageLicenseImages(cn_Dest)
            End If

            If chkMLImagesAlt.Checked AndAlso Not mWarning Then
                WriteLogEntry("Converting marriage license images...")
                ConvertMarriageLicenseImagesAlt(cn_Dest)
            End If

            If chkMil.Checked AndAlso Not mWarning Then
                WriteLogEntry("Converting military discharge images...")
                ConvertMilitaryDischarge(cn_Dest)
            End If

            If chkBar.Checked AndAlso Not mWarning Then
                WriteLogEntry("Converting RECORDBAR images...")
                ConvertBar(cn_Dest)
            End If

            If chkMan.Checked AndAlso Not mWarning Then
                WriteLogEntry("Converting RECORDMAN images...")
                ConvertMan(cn_Dest)
            End If

            ' The two trailing blank lines separate this run from the next one in the appended log.
            WriteLogEntry("End conversion [" & Now().ToShortDateString & " " & Now().ToLongTimeString & "]" & System.Environment.NewLine & System.Environment.NewLine)
            mLogWriter.Flush()

            ' Force makes sure the final status is shown even if the last update was less than a
            ' second ago.
            UpdateStatus("Conversion complete!", True)
        Finally
            ' Whether or not a step failed, the log is closed and the form is usable again.
            ' Closing the writer also closes mLogFile, which is what stops WriteLogEntry from
            ' writing afterwards.
            If mLogWriter IsNot Nothing Then mLogWriter.Close()
            Me.Cursor = Cursors.Default
            SetFormState(True)

            ' The connections are closed only after every selected step has finished or failed.
            cn_SourceText.Close()
            cn_SourceText.Dispose()
            cn_Dest.Close()
            cn_Dest.Dispose()
        End Try
    End Sub

End Class
