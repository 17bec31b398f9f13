''' <summary>
''' The rules the steps rest on: where a run starts and stops, and what the cleaners cut or default.
''' </summary>
Public Class RuleTests

    <Fact>
    Public Sub DocumentsStartAtTheReceivingAndDocumentNumbersAndStopAtTheRowLimit()
        Using w As New Workspace
            w.Source("CCCCBOREP_CCBOREP.TXT",
                     "ReceivingNumber,InstrumentDate-ISO,FilingDate-ISO,User,InstrumentCode,Consideration,Comments,NumberofWitnesses,FromBookNumber,FromPageNumber,ToPageNumber",
                     "100,2010-03-01,2010-03-04,JDOE,WD,,,,,,", "200,2010-03-01,2010-03-04,JDOE,WD,,,,,,",
                     "300,2010-03-01,2010-03-04,JDOE,WD,,,,,,", "400,2010-03-01,2010-03-04,JDOE,WD,,,,,,")

            ' The first run starts at receiving 200 with a one-row limit, so only 200 is stored;
            ' the second drops the limit and starts at document number 400, so only 400 follows,
            ' and 100 and 300 are never stored.
            w.Form.txtReceiving.Text = "200"
            w.Form.txtRows.Text = "1"
            w.Convert(w.Form.chkDocs)
            w.Form.txtRows.Text = String.Empty
            w.Form.txtDocNumber.Text = "400"
            w.Convert(w.Form.chkDocs)

            Assert.Equal({"200", "400"}, w.Rows("SELECT DocNumber FROM Documents"))
        End Using
    End Sub

    <Fact>
    Public Sub CleanersCutLongNamesAndDefaultOldDates()
        Using w As New Workspace
            ' Sixty characters, ten more than the fifty that Instruments.Name is expected to keep.
            Dim longName As String = New String("W"c, 60)
            w.Source("CCCCAFREP_CCAFREP.TXT", "InstrumentCode,InstrumentDescription", "WD," & longName)
            w.Source("CCCCBOREP_CCBOREP.TXT",
                     "ReceivingNumber,InstrumentDate-ISO,FilingDate-ISO,User,InstrumentCode,Consideration,Comments,NumberofWitnesses,FromBookNumber,FromPageNumber,ToPageNumber",
                     "100,1700-01-01,1799-12-31,JDOE,WD,,,,,,")

            ' Both areas run in one Convert, so the documents find the instrument the first area
            ' stored.
            w.Convert(w.Form.chkInst, w.Form.chkDocs)

            Assert.Equal({longName.Substring(0, 50)}, w.Rows("SELECT Name FROM Instruments"))
            Assert.Contains("Truncating Instrument name " & longName, w.Log)
            ' Both source dates are rejected: DocumentDate stays empty while RecordDateTime falls
            ' back to midnight on 1/1/1900, and each rejection is logged under the receiving
            ' number.
            Assert.Equal({"|01/01/1900 00:00:00"}, w.Rows("SELECT DocumentDate, RecordDateTime FROM Documents"))
            Assert.Contains("100> Invalid document date", w.Log)
            Assert.Contains("100> Invalid record date", w.Log)
            ' A RecordDate field with no value gets the same 1900 default straight from the
            ' cleaner, without running any step.
            Dim noRecordDate As New List(Of DirtyFieldData) From {New DirtyFieldData With {.FieldName = "RecordDate"}}
            Assert.Equal(DateValue("1/1/1900"), DocumentTextCleaner.Clean(noRecordDate).RecordDateTime.Value)
        End Using
    End Sub

    <Fact>
    Public Sub ADocumentThatCannotBeStoredGetsNoEventsOrBookPage()
        Using w As New Workspace
            ' The unique index makes a second insert of 124 fail, so writing the document throws
            ' and the failure is logged.
            w.Execute("CREATE UNIQUE INDEX OneNumber ON Documents (DocNumber, DepartmentID)")
            w.Execute("INSERT INTO Documents (DocNumber, DepartmentID, ReceiptID) VALUES ('124', 1, 0)")
            w.Source("CCCCBOREP_CCBOREP.TXT",
                     "ReceivingNumber,InstrumentDate-ISO,FilingDate-ISO,User,InstrumentCode,Consideration,Comments,NumberofWitnesses,FromBookNumber,FromPageNumber,ToPageNumber",
                     "124,2010-03-01,2010-03-04,JDOE,WD,,,,12,10,")

            w.Convert(w.Form.chkDocs)

            Assert.Contains("Exception occurred writing document 124", w.Log)
            ' A document that could not be written leaves no events and no book and page row,
            ' though its source row carries book 12, page 10.
            Assert.Empty(w.Rows("SELECT * FROM EventLog"))
            Assert.Empty(w.Rows("SELECT * FROM DocInstruments"))
        End Using
    End Sub

    <Fact>
    Public Sub UccNotesStartAtTheReceivingNumberInBothPasses()
        Using w As New Workspace
            w.Execute("INSERT INTO Documents (DocNumber, DepartmentID, ReceiptID, FileNumber, Consideration, UCCDesc) VALUES ('400', 1, 0, '', 0, ''), ('500', 1, 0, '', 0, '')")
            w.Source("UCALCPP_UCALCPP.TXT", "ReceivingNumber,Comment", "400,OLD FILE", "500,SEE FILE")
            w.Source("UCAMCPP_UCAMCPP.TXT", "ReceivingNumber,LienSerialNumber,LienAmount,CertificateDate", "400,L1,100,2011-01-01", "500,L2,900,2012-06-01")

            ' Starting at 500 leaves 400 untouched in both passes: neither its comment nor its
            ' lien row is applied, so its Notes stay empty and Consideration 0.
            w.Form.txtReceiving.Text = "500"
            w.Convert(w.Form.chkUccNotes)

            Assert.Equal({"400|||0|", "500|SEE FILE|L2|900|2012-06-01"}, w.Rows("SELECT DocNumber, Notes, FileNumber, Consideration, UCCDesc FROM Documents"))
        End Using
    End Sub

    <Theory>
    <InlineData("NE SW", "NE4SW4")>
    <InlineData("N/2 NE", "N2NE4")>
    <InlineData("NE1/4 SW1/4", "NE4SW4")>
    <InlineData("N2 SE4", "N2SE4")>
    <InlineData("LOT 5 EX N 10 FT", "LOT 5 EX N 10 FT")>
    <InlineData("ALL", "ALL")>
    Public Sub LegalQuarterCallsAreWrittenShort(ByVal legal As String, ByVal expected As String)
        ' Quarter calls are shortened to letter pairs with 4 for a quarter and 2 for a half; forms
        ' such as N/2 or NE1/4 fold into the same result, and text that is not quarter calls
        ' passes through unchanged.
        Dim fields As New List(Of DirtyFieldData) From {New DirtyFieldData With {.FieldName = "Legal", .SingleValue = legal}}

        Assert.Equal(expected, LegalTextCleaner.Clean(fields).Legal)
    End Sub

    <Fact>
    Public Sub APartLegalGoesToTheNotes()
        Dim fields As New List(Of DirtyFieldData) From {
            New DirtyFieldData With {.FieldName = "Notes", .SingleValue = "FARM"},
            New DirtyFieldData With {.FieldName = "Legal", .SingleValue = "PART"}}

        Dim cleaned As CleanedUpLegal = LegalTextCleaner.Clean(fields)

        ' PART is taken off the legal and appended to the existing Notes after a newline, leaving
        ' Legal as an empty string.
        Assert.Equal({"FARM" & vbNewLine & "PART", ""}, {cleaned.Notes, cleaned.Legal})
    End Sub

End Class
