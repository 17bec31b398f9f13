Imports System.Drawing
Imports System.Drawing.Imaging

''' <summary>
''' One test an image area: each files its pages under the resource path's Images folder by the
''' department and the document's date.
''' </summary>
Public Class ImageStepTests

    ''' <summary>Writes a single-page TIFF.</summary>
    Private Shared Sub Page(ByVal fileName As String)
        ' An 8 by 8, 24-bit bitmap saved as TIFF gives a real one-frame image, which the split
        ' test needs because it counts frames; the other tests only write text into files named
        ' .TIF.
        Using picture As New Bitmap(8, 8, PixelFormat.Format24bppRgb), stream As New FileStream(fileName, FileMode.Create)
            picture.Save(stream, ImageFormat.Tiff)
        End Using
    End Sub

    Private Shared Function Filed(ByVal w As Workspace, ByVal folder As String) As String()
        ' Returns the file names in one date folder under res/Images/Recorder, sorted so arrays
        ' compare in a fixed order; Directory.GetFiles throws if the folder does not exist, so
        ' each folder asked for must have been made by the step.
        Return Directory.GetFiles(Path.Combine(w.Folder("res"), "Images", "Recorder", folder)).Select(AddressOf Path.GetFileName).OrderBy(Function(f) f).ToArray()
    End Function

    <Fact>
    Public Sub ImagesAreMovedByTheirIndexesCreatedDate()
        Using w As New Workspace
            ' The document has to exist before its images are filed; index rows reach it by
            ' receiving number, with 000123 matching the stored 123.
            w.Execute("INSERT INTO Documents (DocNumber, DepartmentID, ReceiptID) VALUES ('123', 1, 0)")
            Dim batch As String = Directory.CreateDirectory(Path.Combine(w.Folder("img"), "batch1")).FullName
            ' Fields are comma-separated, with the receiving number third, a yyyyMMdd date
            ' seventeenth and the image name last; B is listed before A, yet the asserts expect A
            ' as page 1, and the row with no date still becomes page 3, under 1900/Jan/01.
            File.WriteAllLines(Path.Combine(batch, "IDX.000"), {
                "a,b,000123,d,12,f,10,h,i,j,k,l,m,n,o,p,20140305,B.TIF",
                "a,b,000123,d,12,f,10,h,i,j,k,l,m,n,o,p,20140305,A.TIF",
                "a,b,000123,d,12,f,10,h,i,j,k,l,m,n,o,p,,D.TIF",
                "a,b,000045,d,12,f,10,h,i,j,k,l,m,n,o,p,20140305,C.TIF"})
            For Each name In {"A", "B", "C", "D"}
                ' Each image holds its own letter, so a filed copy can be traced to its source.
                File.WriteAllText(Path.Combine(batch, name & ".TIF"), name)
            Next

            ' Receiving 45 lies below this start and also has no document, so C.TIF is not filed
            ' and stays in the batch folder.
            w.Form.txtReceiving.Text = "100"
            w.Convert(w.Form.chkImg)

            Assert.Equal({"123-0001.tif", "123-0002.tif"}, Filed(w, "2014/Mar/05"))
            Assert.Equal({"123-0003.tif"}, Filed(w, "1900/Jan/01"))
            Assert.Equal("A", File.ReadAllText(Path.Combine(w.Folder("res"), "Images/Recorder/2014/Mar/05/123-0001.tif")))
            ' RelativePath uses backslashes on any host, and page numbers keep counting across
            ' both date folders of the one document.
            Assert.Equal({"1|Recorder\2014\Mar\05|123-0001.tif|1", "1|Recorder\2014\Mar\05|123-0002.tif|2", "1|Recorder\1900\Jan\01|123-0003.tif|3"},
                         w.Rows("SELECT DocID, RelativePath, FileName, PageNumber FROM Images"))
            Assert.True(File.Exists(Path.Combine(batch, "C.TIF")))
        End Using
    End Sub

    <Fact>
    Public Sub MarriageLicenseImagesAreSplitIntoPagesOfANewDocument()
        Using w As New Workspace
            Page(Path.Combine(w.Root, "p1.tif"))
            Page(Path.Combine(w.Root, "p2.tif"))
            ' tiffcp joins the two one-page files into a two-frame ML777.TIF; WaitForExit makes
            ' sure the file is written before the step reads it.
            Process.Start("tiffcp", String.Join(" ", {"p1.tif", "p2.tif", Path.Combine(w.Folder("img"), "ML777.TIF")}.Select(Function(f) Path.Combine(w.Root, f)))).WaitForExit()
            Page(Path.Combine(w.Folder("img"), "ML777B.TIF"))
            ' No scans folder exists under img, yet three pages are filed, so the listed images
            ' are found by file name in the img folder; with no date given they go to 1900/Jan/01.
            File.WriteAllLines(Path.Combine(w.Folder("img"), "EXPOBJSPY.TXT"), {"ReceivingNumber,FileName", "000777,scans/ML777B.TIF", "000777,scans/ML777.TIF"})

            w.Convert(w.Form.chkMLImages)

            Assert.Equal({"777-0001.tif", "777-0002.tif", "777-0003.tif"}, Filed(w, "1900/Jan/01"))
            ' Reading the bytes first keeps the Image from holding the filed TIFF open while its
            ' frames are counted; every split page must be a single frame.
            Using split As Image = Image.FromStream(New MemoryStream(File.ReadAllBytes(Path.Combine(w.Folder("res"), "Images/Recorder/1900/Jan/01/777-0002.tif"))))
                Assert.Equal(1, split.GetFrameCount(FrameDimension.Page))
            End Using
            ' The step creates the document itself, storing 777 without the leading zeros, and
            ' logs one Converted and one Created event for it.
            Assert.Equal({"777|2"}, w.Rows("SELECT DocNumber, Pages FROM Documents"))
            Assert.Equal({"1|777-0001.tif|1", "1|777-0002.tif|2", "1|777-0003.tif|3"}, w.Rows("SELECT DocID, FileName, PageNumber FROM Images"))
            Assert.Equal({"Converted", "Created"}, w.Rows("SELECT Title FROM EventLog"))
        End Using
    End Sub

    <Fact>
    Public Sub MarriageLicenseImagesAltFileEachListedPageOfANewDocument()
        Using w As New Workspace
            ' GONE.TIF is listed but never written, so it is logged as not found and filed
            ' nowhere, though the document's Pages still counts all three listed rows; P2 is
            ' listed first, yet the file holding 1 becomes page 1.
            File.WriteAllLines(Path.Combine(w.Folder("img"), "EXPOBJSPY.TXT"), {"ReceivingNumber,FileName", "888,P2.TIF", "888,P1.TIF", "888,GONE.TIF"})
            File.WriteAllText(Path.Combine(w.Folder("img"), "P1.TIF"), "1")
            File.WriteAllText(Path.Combine(w.Folder("img"), "P2.TIF"), "2")

            w.Convert(w.Form.chkMLImagesAlt)

            Assert.Equal({"888-0001.tif", "888-0002.tif"}, Filed(w, "1900/Jan/01"))
            Assert.Equal("1", File.ReadAllText(Path.Combine(w.Folder("res"), "Images/Recorder/1900/Jan/01/888-0001.tif")))
            Assert.Equal({"888|3"}, w.Rows("SELECT DocNumber, Pages FROM Documents"))
            Assert.Equal({"1|888-0001.tif|1", "1|888-0002.tif|2"}, w.Rows("SELECT DocID, FileName, PageNumber FROM Images"))
            Assert.Contains("Image GONE.TIF not found", w.Log)
        End Using
    End Sub

    <Theory>
    <InlineData("chkMil", "MILITARY.TXT")>
    <InlineData("chkBar", "RECORDBAR.TXT")>
    <InlineData("chkMan", "RECORDMAN.TXT")>
    Public Sub IndexedImagesGoToExistingDocumentsOnly(ByVal box As String, ByVal index As String)
        Using w As New Workspace
            ' The existing document's RecordDateTime chooses the date folder, 2011/Jul/04, since
            ' these index files carry no date.
            w.Execute("INSERT INTO Documents (DocNumber, DepartmentID, ReceiptID, RecordDateTime) VALUES ('123', 1, 0, '2011-07-04 10:00:00')")
            File.WriteAllLines(Path.Combine(w.Folder("img"), index), {"ReceivingNumber,FileName", "123,D1.TIF", "999,D2.TIF"})
            File.WriteAllText(Path.Combine(w.Folder("img"), "D1.TIF"), "1")
            File.WriteAllText(Path.Combine(w.Folder("img"), "D2.TIF"), "2")

            ' Boxes are looked up by control name in grpAreas, so each InlineData name must match
            ' a check box on the form.
            w.Convert(CType(w.Form.grpAreas.Controls(box), CheckBox))

            Assert.Equal({"123-0001.tif"}, Filed(w, "2011/Jul/04"))
            Assert.Equal({"1|Recorder\2011\Jul\04|123-0001.tif|1"}, w.Rows("SELECT DocID, RelativePath, FileName, PageNumber FROM Images"))
            ' Receiving 999 has no document: it is logged, and D2.TIF is left where it was.
            Assert.Contains("999> no document found for image D2.TIF", w.Log)
            Assert.True(File.Exists(Path.Combine(w.Folder("img"), "D2.TIF")))
        End Using
    End Sub

End Class
