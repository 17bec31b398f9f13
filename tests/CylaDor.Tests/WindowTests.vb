Imports CylaDor.My

''' <summary>
''' Each test builds its own Workspace, so folders, database and the main window's default instance
''' are fresh and are deleted on dispose.
''' </summary>
Public Class WindowTests

    <Fact>
    Public Sub StartLoadsTheSavedSettingsDepartmentsAndVersion()
        Using w As New Workspace
            ' Answer dismisses the confirmation box with OK and returns its caption and message,
            ' joined by ": ".
            Dim saved = w.Answer(Sub() Workspace.Raise(w.Form.linkSaveSettings, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(w.Form.linkSaveSettings.Links(0))))
            Assert.Equal({"Settings Saved: Server settings were successfully saved"}, saved)

            ' Clearing the default instance makes the next access create a new frmMain, so the
            ' values below come from the saved settings and not from the Workspace's window.
            MyProject.Forms.frmMain = Nothing
            Dim started As frmMain = MyProject.Forms.frmMain
            started.Show()
            Assert.Equal({w.Folder("src"), w.Folder("img"), w.Folder("log"), w.Folder("db"), "Recorder"},
                         {started.txtSrcData.Text, started.txtSrcImages.Text, started.txtLog.Text, started.txtDestSql.Text, started.txtDestDatabase.Text})
            ' The list starts with an empty entry, followed by the departments in the database;
            ' Workspace inserted only "Recorder".
            Assert.Equal({"", "Recorder"}, started.cboDepartments.Items.Cast(Of String)())
            Assert.Matches("^Version \d+\.\d+", started.lblVersion.Text)
            started.Close()
        End Using
    End Sub

    <Fact>
    Public Sub BrowseButtonsFillTheirFolderBoxes()
        Using w As New Workspace
            ' Each tuple pairs a browse button with the text box it should fill.
            For Each pair In {Tuple.Create(w.Form.btnSrcBrowse, w.Form.txtSrcData), Tuple.Create(w.Form.btnLog, w.Form.txtLog), Tuple.Create(w.Form.btnImageBrowse, w.Form.txtSrcImages)}
                ' The path is set again before each click, so every box is checked against the
                ' same folder.
                w.Form.dlgFolder.SelectedPath = w.Folder("res")
                w.Answer(Sub() Workspace.Raise(pair.Item1, "OnClick", EventArgs.Empty))
                Assert.Equal(w.Folder("res"), pair.Item2.Text)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub LeavingTheDatabaseBoxReloadsDepartmentsAndIgnoresABadServer()
        Using w As New Workspace
            ' "Land" is inserted after "Recorder" but is expected first, so the reload does not
            ' keep insertion order.
            w.Execute("INSERT INTO Departments (DeptName) VALUES ('Land')")
            Workspace.Raise(w.Form.txtDestDatabase, "OnLeave", EventArgs.Empty)
            Assert.Equal({"", "Land", "Recorder"}, w.Form.cboDepartments.Items.Cast(Of String)())

            ' With a folder that doesn't exist, the reload must neither throw nor change the list,
            ' so the count stays 3.
            w.Form.txtDestSql.Text = w.Folder("missing")
            Workspace.Raise(w.Form.txtDestDatabase, "OnLeave", EventArgs.Empty)
            Assert.Equal(3, w.Form.cboDepartments.Items.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ConvertWritesTheLogAndSaysDone()
        Using w As New Workspace
            w.Form.chkInst.Checked = True
            ' The source has a header, two codes and a row that holds only a comma. Only two
            ' instruments are expected, so the blank row is skipped.
            w.Source("CCCCAFREP_CCAFREP.TXT", "InstrumentCode,InstrumentDescription", "WD,WARRANTY DEED", "QC,QUIT CLAIM", ",")

            Dim messages = w.Answer(Sub() Workspace.Raise(w.Form.btnConvert, "OnClick", EventArgs.Empty))

            ' The box has an empty caption, so caption, ": " and "Done" give ": Done".
            Assert.Equal({": Done"}, messages)
            Assert.Contains("Begin conversion", w.Log)
            Assert.Contains("End conversion", w.Log)
            Assert.Equal("Conversion complete!", w.Form.lblStatus.Text)
            Assert.True(w.Form.btnConvert.Enabled)
            Assert.Equal({"WARRANTY DEED|WD|0|1|1|0|0|1|1|1|1", "QUIT CLAIM|QC|0|1|1|0|0|1|1|1|1"},
                         w.Rows("SELECT Name, Code, BookTypeID, IsDocumentType, Active, CanRelease, Restricted, ShowMainTab, ShowFeeTab, ShowRelatingTab, ShowLegalsTab FROM Instruments"))
        End Using
    End Sub

    <Fact>
    Public Sub AFailingStepStillClosesTheLogAndFreesTheWindow()
        Using w As New Workspace
            w.Form.chkInst.Checked = True

            ' Convert is called directly rather than through a click, so the exception reaches the
            ' test. No source file was written, which makes the instruments step throw.
            Assert.Throws(Of FileNotFoundException)(Sub() w.Form.Convert())

            Assert.True(w.Form.btnConvert.Enabled)
            Assert.Equal(Cursors.Default, w.Form.Cursor)
            ' Opening with FileShare.None succeeds only if no other handle still holds the log.
            Using log As New FileStream(Path.Combine(w.Folder("log"), "log.txt"), FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                Assert.Contains("Begin conversion", New StreamReader(log).ReadToEnd())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub NoDepartmentWarnsAndStopsTheLaterSteps()
        Using w As New Workspace
            ' Index 0 is the empty entry, which means no department is selected.
            w.Form.cboDepartments.SelectedIndex = 0
            w.Form.chkDocs.Checked = True
            w.Form.chkLegal.Checked = True

            Dim messages = w.Answer(Sub() Workspace.Raise(w.Form.btnConvert, "OnClick", EventArgs.Empty))

            Assert.Equal({"No Department Selected: Please select a department from the list."}, messages)
            Assert.DoesNotContain("Converting legals", w.Log)
            Assert.Empty(w.Rows("SELECT * FROM Documents"))
        End Using
    End Sub

End Class
