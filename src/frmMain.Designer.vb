<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.grpSource = New System.Windows.Forms.GroupBox()
        Me.grpDest = New System.Windows.Forms.GroupBox()
        Me.grpAreas = New System.Windows.Forms.GroupBox()
        Me.gbImages = New System.Windows.Forms.GroupBox()
        Me.gbConvert = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtSrcData = New System.Windows.Forms.TextBox()
        Me.btnSrcBrowse = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtSrcImages = New System.Windows.Forms.TextBox()
        Me.btnImageBrowse = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtLog = New System.Windows.Forms.TextBox()
        Me.btnLog = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtDestSql = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtDestDatabase = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cboDepartments = New System.Windows.Forms.ComboBox()
        Me.linkSaveSettings = New System.Windows.Forms.LinkLabel()
        Me.chkInst = New System.Windows.Forms.CheckBox()
        Me.chkSubdiv = New System.Windows.Forms.CheckBox()
        Me.chkCust = New System.Windows.Forms.CheckBox()
        Me.chkDocs = New System.Windows.Forms.CheckBox()
        Me.chkLegal = New System.Windows.Forms.CheckBox()
        Me.chkNames = New System.Windows.Forms.CheckBox()
        Me.chkPartyAddress = New System.Windows.Forms.CheckBox()
        Me.chkRelated = New System.Windows.Forms.CheckBox()
        Me.chkParcel = New System.Windows.Forms.CheckBox()
        Me.chkUccInst = New System.Windows.Forms.CheckBox()
        Me.chkUccDocs = New System.Windows.Forms.CheckBox()
        Me.chkUCCDebtor = New System.Windows.Forms.CheckBox()
        Me.chkUCCSecured = New System.Windows.Forms.CheckBox()
        Me.chkUccCollateral = New System.Windows.Forms.CheckBox()
        Me.chkUccConsideration = New System.Windows.Forms.CheckBox()
        Me.chkUccNotes = New System.Windows.Forms.CheckBox()
        Me.chkReceipt = New System.Windows.Forms.CheckBox()
        Me.chkML = New System.Windows.Forms.CheckBox()
        Me.chkImg = New System.Windows.Forms.CheckBox()
        Me.chkMLImages = New System.Windows.Forms.CheckBox()
        Me.chkMLImagesAlt = New System.Windows.Forms.CheckBox()
        Me.chkMil = New System.Windows.Forms.CheckBox()
        Me.chkBar = New System.Windows.Forms.CheckBox()
        Me.chkMan = New System.Windows.Forms.CheckBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.radMove = New System.Windows.Forms.RadioButton()
        Me.radCopySkip = New System.Windows.Forms.RadioButton()
        Me.radCopy = New System.Windows.Forms.RadioButton()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtDocNumber = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtReceiving = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtRows = New System.Windows.Forms.TextBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.btnConvert = New System.Windows.Forms.Button()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.dlgFolder = New System.Windows.Forms.FolderBrowserDialog()
        Me.grpSource.SuspendLayout()
        Me.grpDest.SuspendLayout()
        Me.grpAreas.SuspendLayout()
        Me.gbImages.SuspendLayout()
        Me.gbConvert.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpSource
        '
        Me.grpSource.Controls.Add(Me.Label1)
        Me.grpSource.Controls.Add(Me.txtSrcData)
        Me.grpSource.Controls.Add(Me.btnSrcBrowse)
        Me.grpSource.Controls.Add(Me.Label7)
        Me.grpSource.Controls.Add(Me.txtSrcImages)
        Me.grpSource.Controls.Add(Me.btnImageBrowse)
        Me.grpSource.Controls.Add(Me.Label2)
        Me.grpSource.Controls.Add(Me.txtLog)
        Me.grpSource.Controls.Add(Me.btnLog)
        Me.grpSource.Location = New System.Drawing.Point(12, 12)
        Me.grpSource.Name = "grpSource"
        Me.grpSource.Size = New System.Drawing.Size(376, 112)
        Me.grpSource.Text = "Source"
        '
        'grpDest
        '
        Me.grpDest.Controls.Add(Me.Label3)
        Me.grpDest.Controls.Add(Me.txtDestSql)
        Me.grpDest.Controls.Add(Me.Label4)
        Me.grpDest.Controls.Add(Me.txtDestDatabase)
        Me.grpDest.Controls.Add(Me.Label5)
        Me.grpDest.Controls.Add(Me.cboDepartments)
        Me.grpDest.Controls.Add(Me.linkSaveSettings)
        Me.grpDest.Location = New System.Drawing.Point(396, 12)
        Me.grpDest.Name = "grpDest"
        Me.grpDest.Size = New System.Drawing.Size(376, 112)
        Me.grpDest.Text = "Destination"
        '
        'grpAreas
        '
        Me.grpAreas.Controls.Add(Me.chkInst)
        Me.grpAreas.Controls.Add(Me.chkSubdiv)
        Me.grpAreas.Controls.Add(Me.chkCust)
        Me.grpAreas.Controls.Add(Me.chkDocs)
        Me.grpAreas.Controls.Add(Me.chkLegal)
        Me.grpAreas.Controls.Add(Me.chkNames)
        Me.grpAreas.Controls.Add(Me.chkPartyAddress)
        Me.grpAreas.Controls.Add(Me.chkRelated)
        Me.grpAreas.Controls.Add(Me.chkParcel)
        Me.grpAreas.Controls.Add(Me.chkUccInst)
        Me.grpAreas.Controls.Add(Me.chkUccDocs)
        Me.grpAreas.Controls.Add(Me.chkUCCDebtor)
        Me.grpAreas.Controls.Add(Me.chkUCCSecured)
        Me.grpAreas.Controls.Add(Me.chkUccCollateral)
        Me.grpAreas.Controls.Add(Me.chkUccConsideration)
        Me.grpAreas.Controls.Add(Me.chkUccNotes)
        Me.grpAreas.Controls.Add(Me.chkReceipt)
        Me.grpAreas.Controls.Add(Me.chkML)
        Me.grpAreas.Controls.Add(Me.chkImg)
        Me.grpAreas.Controls.Add(Me.chkMLImages)
        Me.grpAreas.Controls.Add(Me.chkMLImagesAlt)
        Me.grpAreas.Controls.Add(Me.chkMil)
        Me.grpAreas.Controls.Add(Me.chkBar)
        Me.grpAreas.Controls.Add(Me.chkMan)
        Me.grpAreas.Location = New System.Drawing.Point(12, 130)
        Me.grpAreas.Name = "grpAreas"
        Me.grpAreas.Size = New System.Drawing.Size(760, 180)
        Me.grpAreas.Text = "Areas to convert"
        '
        'gbImages
        '
        Me.gbImages.Controls.Add(Me.CheckBox1)
        Me.gbImages.Controls.Add(Me.radMove)
        Me.gbImages.Controls.Add(Me.radCopySkip)
        Me.gbImages.Controls.Add(Me.radCopy)
        Me.gbImages.Location = New System.Drawing.Point(12, 316)
        Me.gbImages.Name = "gbImages"
        Me.gbImages.Size = New System.Drawing.Size(376, 104)
        Me.gbImages.Text = "Image files"
        '
        'gbConvert
        '
        Me.gbConvert.Controls.Add(Me.Label6)
        Me.gbConvert.Controls.Add(Me.txtDocNumber)
        Me.gbConvert.Controls.Add(Me.Label8)
        Me.gbConvert.Controls.Add(Me.txtReceiving)
        Me.gbConvert.Controls.Add(Me.Label9)
        Me.gbConvert.Controls.Add(Me.txtRows)
        Me.gbConvert.Location = New System.Drawing.Point(396, 316)
        Me.gbConvert.Name = "gbConvert"
        Me.gbConvert.Size = New System.Drawing.Size(376, 104)
        Me.gbConvert.Text = "Where to start"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(88, 17)
        Me.Label1.Text = "Source data:"
        '
        'txtSrcData
        '
        Me.txtSrcData.Location = New System.Drawing.Point(104, 22)
        Me.txtSrcData.Name = "txtSrcData"
        Me.txtSrcData.Size = New System.Drawing.Size(226, 20)
        '
        'btnSrcBrowse
        '
        Me.btnSrcBrowse.Location = New System.Drawing.Point(336, 21)
        Me.btnSrcBrowse.Name = "btnSrcBrowse"
        Me.btnSrcBrowse.Size = New System.Drawing.Size(30, 23)
        Me.btnSrcBrowse.Text = "..."
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(10, 54)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(88, 17)
        Me.Label7.Text = "Images:"
        '
        'txtSrcImages
        '
        Me.txtSrcImages.Location = New System.Drawing.Point(104, 51)
        Me.txtSrcImages.Name = "txtSrcImages"
        Me.txtSrcImages.Size = New System.Drawing.Size(226, 20)
        '
        'btnImageBrowse
        '
        Me.btnImageBrowse.Location = New System.Drawing.Point(336, 50)
        Me.btnImageBrowse.Name = "btnImageBrowse"
        Me.btnImageBrowse.Size = New System.Drawing.Size(30, 23)
        Me.btnImageBrowse.Text = "..."
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 83)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(88, 17)
        Me.Label2.Text = "Log folder:"
        '
        'txtLog
        '
        Me.txtLog.Location = New System.Drawing.Point(104, 80)
        Me.txtLog.Name = "txtLog"
        Me.txtLog.Size = New System.Drawing.Size(226, 20)
        '
        'btnLog
        '
        Me.btnLog.Location = New System.Drawing.Point(336, 79)
        Me.btnLog.Name = "btnLog"
        Me.btnLog.Size = New System.Drawing.Size(30, 23)
        Me.btnLog.Text = "..."
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 25)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(88, 17)
        Me.Label3.Text = "Server:"
        '
        'txtDestSql
        '
        Me.txtDestSql.Location = New System.Drawing.Point(104, 22)
        Me.txtDestSql.Name = "txtDestSql"
        Me.txtDestSql.Size = New System.Drawing.Size(262, 20)
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(10, 54)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(88, 17)
        Me.Label4.Text = "Database:"
        '
        'txtDestDatabase
        '
        Me.txtDestDatabase.Location = New System.Drawing.Point(104, 51)
        Me.txtDestDatabase.Name = "txtDestDatabase"
        Me.txtDestDatabase.Size = New System.Drawing.Size(262, 20)
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(10, 83)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(88, 17)
        Me.Label5.Text = "Department:"
        '
        'cboDepartments
        '
        Me.cboDepartments.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDepartments.Location = New System.Drawing.Point(104, 80)
        Me.cboDepartments.Name = "cboDepartments"
        Me.cboDepartments.Size = New System.Drawing.Size(170, 21)
        '
        'linkSaveSettings
        '
        Me.linkSaveSettings.AutoSize = True
        Me.linkSaveSettings.Location = New System.Drawing.Point(286, 83)
        Me.linkSaveSettings.Name = "linkSaveSettings"
        Me.linkSaveSettings.Size = New System.Drawing.Size(80, 17)
        Me.linkSaveSettings.Text = "Save settings"
        '
        'chkInst
        '
        Me.chkInst.Location = New System.Drawing.Point(12, 22)
        Me.chkInst.Name = "chkInst"
        Me.chkInst.Size = New System.Drawing.Size(150, 21)
        Me.chkInst.Text = "Instruments"
        '
        'chkSubdiv
        '
        Me.chkSubdiv.Location = New System.Drawing.Point(12, 47)
        Me.chkSubdiv.Name = "chkSubdiv"
        Me.chkSubdiv.Size = New System.Drawing.Size(150, 21)
        Me.chkSubdiv.Text = "Subdivisions"
        '
        'chkCust
        '
        Me.chkCust.Location = New System.Drawing.Point(12, 72)
        Me.chkCust.Name = "chkCust"
        Me.chkCust.Size = New System.Drawing.Size(150, 21)
        Me.chkCust.Text = "Customers"
        '
        'chkDocs
        '
        Me.chkDocs.Location = New System.Drawing.Point(12, 97)
        Me.chkDocs.Name = "chkDocs"
        Me.chkDocs.Size = New System.Drawing.Size(150, 21)
        Me.chkDocs.Text = "Documents"
        '
        'chkLegal
        '
        Me.chkLegal.Location = New System.Drawing.Point(12, 122)
        Me.chkLegal.Name = "chkLegal"
        Me.chkLegal.Size = New System.Drawing.Size(150, 21)
        Me.chkLegal.Text = "Legals"
        '
        'chkNames
        '
        Me.chkNames.Location = New System.Drawing.Point(12, 147)
        Me.chkNames.Name = "chkNames"
        Me.chkNames.Size = New System.Drawing.Size(150, 21)
        Me.chkNames.Text = "Parties"
        '
        'chkPartyAddress
        '
        Me.chkPartyAddress.Location = New System.Drawing.Point(165, 22)
        Me.chkPartyAddress.Name = "chkPartyAddress"
        Me.chkPartyAddress.Size = New System.Drawing.Size(175, 21)
        Me.chkPartyAddress.Text = "Party addresses"
        '
        'chkRelated
        '
        Me.chkRelated.Location = New System.Drawing.Point(165, 47)
        Me.chkRelated.Name = "chkRelated"
        Me.chkRelated.Size = New System.Drawing.Size(175, 21)
        Me.chkRelated.Text = "Related docs"
        '
        'chkParcel
        '
        Me.chkParcel.Location = New System.Drawing.Point(165, 72)
        Me.chkParcel.Name = "chkParcel"
        Me.chkParcel.Size = New System.Drawing.Size(175, 21)
        Me.chkParcel.Text = "Assessor numbers"
        '
        'chkUccInst
        '
        Me.chkUccInst.Location = New System.Drawing.Point(165, 97)
        Me.chkUccInst.Name = "chkUccInst"
        Me.chkUccInst.Size = New System.Drawing.Size(175, 21)
        Me.chkUccInst.Text = "UCC instruments"
        '
        'chkUccDocs
        '
        Me.chkUccDocs.Location = New System.Drawing.Point(165, 122)
        Me.chkUccDocs.Name = "chkUccDocs"
        Me.chkUccDocs.Size = New System.Drawing.Size(175, 21)
        Me.chkUccDocs.Text = "UCC documents"
        '
        'chkUCCDebtor
        '
        Me.chkUCCDebtor.Location = New System.Drawing.Point(165, 147)
        Me.chkUCCDebtor.Name = "chkUCCDebtor"
        Me.chkUCCDebtor.Size = New System.Drawing.Size(175, 21)
        Me.chkUCCDebtor.Text = "UCC debtors"
        '
        'chkUCCSecured
        '
        Me.chkUCCSecured.Location = New System.Drawing.Point(345, 22)
        Me.chkUCCSecured.Name = "chkUCCSecured"
        Me.chkUCCSecured.Size = New System.Drawing.Size(190, 21)
        Me.chkUCCSecured.Text = "UCC secured parties"
        '
        'chkUccCollateral
        '
        Me.chkUccCollateral.Location = New System.Drawing.Point(345, 47)
        Me.chkUccCollateral.Name = "chkUccCollateral"
        Me.chkUccCollateral.Size = New System.Drawing.Size(190, 21)
        Me.chkUccCollateral.Text = "UCC collateral"
        '
        'chkUccConsideration
        '
        Me.chkUccConsideration.Location = New System.Drawing.Point(345, 72)
        Me.chkUccConsideration.Name = "chkUccConsideration"
        Me.chkUccConsideration.Size = New System.Drawing.Size(190, 21)
        Me.chkUccConsideration.Text = "UCC consideration"
        '
        'chkUccNotes
        '
        Me.chkUccNotes.Location = New System.Drawing.Point(345, 97)
        Me.chkUccNotes.Name = "chkUccNotes"
        Me.chkUccNotes.Size = New System.Drawing.Size(190, 21)
        Me.chkUccNotes.Text = "UCC notes"
        '
        'chkReceipt
        '
        Me.chkReceipt.Location = New System.Drawing.Point(345, 122)
        Me.chkReceipt.Name = "chkReceipt"
        Me.chkReceipt.Size = New System.Drawing.Size(190, 21)
        Me.chkReceipt.Text = "Receipts"
        '
        'chkML
        '
        Me.chkML.Location = New System.Drawing.Point(345, 147)
        Me.chkML.Name = "chkML"
        Me.chkML.Size = New System.Drawing.Size(190, 21)
        Me.chkML.Text = "Marriage licenses"
        '
        'chkImg
        '
        Me.chkImg.Location = New System.Drawing.Point(540, 22)
        Me.chkImg.Name = "chkImg"
        Me.chkImg.Size = New System.Drawing.Size(215, 21)
        Me.chkImg.Text = "Images"
        '
        'chkMLImages
        '
        Me.chkMLImages.Location = New System.Drawing.Point(540, 47)
        Me.chkMLImages.Name = "chkMLImages"
        Me.chkMLImages.Size = New System.Drawing.Size(215, 21)
        Me.chkMLImages.Text = "Marriage license images"
        '
        'chkMLImagesAlt
        '
        Me.chkMLImagesAlt.Location = New System.Drawing.Point(540, 72)
        Me.chkMLImagesAlt.Name = "chkMLImagesAlt"
        Me.chkMLImagesAlt.Size = New System.Drawing.Size(215, 21)
        Me.chkMLImagesAlt.Text = "Marriage license images (alt)"
        '
        'chkMil
        '
        Me.chkMil.Location = New System.Drawing.Point(540, 97)
        Me.chkMil.Name = "chkMil"
        Me.chkMil.Size = New System.Drawing.Size(215, 21)
        Me.chkMil.Text = "Military discharge images"
        '
        'chkBar
        '
        Me.chkBar.Location = New System.Drawing.Point(540, 122)
        Me.chkBar.Name = "chkBar"
        Me.chkBar.Size = New System.Drawing.Size(215, 21)
        Me.chkBar.Text = "RECORDBAR images"
        '
        'chkMan
        '
        Me.chkMan.Location = New System.Drawing.Point(540, 147)
        Me.chkMan.Name = "chkMan"
        Me.chkMan.Size = New System.Drawing.Size(215, 21)
        Me.chkMan.Text = "RECORDMAN images"
        '
        'CheckBox1
        '
        Me.CheckBox1.Location = New System.Drawing.Point(12, 22)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(180, 21)
        Me.CheckBox1.Text = "CheckBox1"
        '
        'radMove
        '
        Me.radMove.Checked = True
        Me.radMove.Location = New System.Drawing.Point(12, 47)
        Me.radMove.Name = "radMove"
        Me.radMove.Size = New System.Drawing.Size(180, 21)
        Me.radMove.Text = "Move"
        '
        'radCopySkip
        '
        Me.radCopySkip.Location = New System.Drawing.Point(12, 72)
        Me.radCopySkip.Name = "radCopySkip"
        Me.radCopySkip.Size = New System.Drawing.Size(180, 21)
        Me.radCopySkip.Text = "Copy, skip existing"
        '
        'radCopy
        '
        Me.radCopy.Location = New System.Drawing.Point(200, 47)
        Me.radCopy.Name = "radCopy"
        Me.radCopy.Size = New System.Drawing.Size(160, 21)
        Me.radCopy.Text = "Copy"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(10, 25)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(150, 17)
        Me.Label6.Text = "Start document number:"
        '
        'txtDocNumber
        '
        Me.txtDocNumber.Location = New System.Drawing.Point(170, 22)
        Me.txtDocNumber.Name = "txtDocNumber"
        Me.txtDocNumber.Size = New System.Drawing.Size(100, 20)
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(10, 51)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(150, 17)
        Me.Label8.Text = "Start receiving number:"
        '
        'txtReceiving
        '
        Me.txtReceiving.Location = New System.Drawing.Point(170, 48)
        Me.txtReceiving.Name = "txtReceiving"
        Me.txtReceiving.Size = New System.Drawing.Size(100, 20)
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(10, 77)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(150, 17)
        Me.Label9.Text = "Rows (0 for all):"
        '
        'txtRows
        '
        Me.txtRows.Location = New System.Drawing.Point(170, 74)
        Me.txtRows.Name = "txtRows"
        Me.txtRows.Size = New System.Drawing.Size(100, 20)
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(12, 432)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(640, 20)
        Me.lblStatus.Text = ""
        '
        'btnConvert
        '
        Me.btnConvert.Location = New System.Drawing.Point(672, 428)
        Me.btnConvert.Name = "btnConvert"
        Me.btnConvert.Size = New System.Drawing.Size(100, 28)
        Me.btnConvert.Text = "Convert"
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.Location = New System.Drawing.Point(12, 460)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(300, 17)
        Me.lblVersion.Text = "Version"
        '
        'frmMain
        '
        Me.ClientSize = New System.Drawing.Size(784, 488)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.btnConvert)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.gbConvert)
        Me.Controls.Add(Me.gbImages)
        Me.Controls.Add(Me.grpAreas)
        Me.Controls.Add(Me.grpDest)
        Me.Controls.Add(Me.grpSource)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "CylaDor Conversion"
        Me.grpSource.ResumeLayout(False)
        Me.grpSource.PerformLayout()
        Me.grpDest.ResumeLayout(False)
        Me.grpDest.PerformLayout()
        Me.grpAreas.ResumeLayout(False)
        Me.gbImages.ResumeLayout(False)
        Me.gbImages.PerformLayout()
        Me.gbConvert.ResumeLayout(False)
        Me.gbConvert.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
