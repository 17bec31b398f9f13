''' <summary>
''' One test an area that reads the text exports, each through Convert with that area's box.
''' </summary>
Public Class TextStepTests

    ''' <summary>
    ''' Multi-line Notes are expected to be joined with the platform newline, so expected strings
    ''' are built from Environment.NewLine.
    ''' </summary>
    Private Shared ReadOnly NL As String = Environment.NewLine

    <Fact>
    Public Sub SubdivisionsAddCityCodeOnceAndLinkToTheirCities()
        Using w As New Workspace
            ' The X row has an empty description; subdivisions reach their city by description,
            ' and one with no code is stored as UNKNOWN.
            w.Source("CCCCAXREP_CCAXREP.TXT", "MunicipalityCode,MunicipalityDescription", "SPR,SPRINGFIELD", "X,")
            w.Source("CCCCAYREP_CCAYREP.TXT", "MunicipalityDescription,SubdivisionCode,SubdivisionDescription", "SPRINGFIELD,OAK,OAK HILLS", "SPRINGFIELD,,PINE RIDGE")

            w.Convert(w.Form.chkSubdiv)
            w.Convert(w.Form.chkSubdiv)

            Assert.Equal({"1"}, w.Rows("SELECT COUNT(*) FROM pragma_table_info('Cities') WHERE name = 'CityCode'"))
            Assert.Equal({"1|SPRINGFIELD|SPR", "2|SPRINGFIELD|SPR"}, w.Rows("SELECT CityID, CityName, CityCode FROM Cities"))
            ' LIMIT 2 keeps the first run's subdivisions, both linked to city 1.
            Assert.Equal({"1|OAK|OAK HILLS", "1|UNKNOWN|PINE RIDGE"}, w.Rows("SELECT CityID, SubCode, SubdivisionName FROM Subdivisions LIMIT 2"))
        End Using
    End Sub

    <Fact>
    Public Sub CustomersGoToCustomersAndPartyLookup()
        Using w As New Workspace
            ' The nine-digit zip is expected back as five digits, a hyphen and four.
            w.Source("rcabr.txt", "CustCode,CustName,Address1,Address2,City,State,Zip", "ABSTRACT1,ACME TITLE,1 MAIN ST,,SPRINGFIELD,IL,627011234")

            w.Convert(w.Form.chkCust)

            ' A new customer starts with zero credit and debit, active and printing return labels,
            ' and ExternalID keeps the full code.
            Assert.Equal({"ACME TITLE|1 MAIN ST||SPRINGFIELD|IL|62701-1234|0|0|1|1|ABSTRACT1"},
                         w.Rows("SELECT Name, Address1, Address2, City, State, Zip, Credit, Debit, Active, PrintReturnLabels, ExternalID FROM Customers"))
            ' PartyCode keeps only six characters, ABSTRACT1 becoming ABSTRA, and the cut is
            ' logged.
            Assert.Equal({"ACME TITLE|62701-1234|ABSTRA"}, w.Rows("SELECT PartyName, Zip, PartyCode FROM PartyLookup"))
            Assert.Contains("Truncated PartyCode ABSTRACT1 for ACME TITLE to six characters", w.Log)
        End Using
    End Sub

    <Fact>
    Public Sub DocumentsBecomeOneDocumentEachWithUserInstrumentBookPageAndEvents()
        Using w As New Workspace
            ' The two 000123 rows make one document, and the second row's comment is not added;
            ' the 124 row has no instrument code and no page numbers.
            w.Source("CCCCBOREP_CCBOREP.TXT",
                     "ReceivingNumber,InstrumentDate-ISO,FilingDate-ISO,User,InstrumentCode,Consideration,Comments,NumberofWitnesses,FromBookNumber,FromPageNumber,ToPageNumber",
                     "000123,2010-03-01,2010-03-04 14:15:00,JDOE,WD,1500.50,NICE HOUSE,2,12,10,12",
                     "000123,2010-03-01,2010-03-04 14:15:00,JDOE,WD,1500.50,SECOND ROW,,12,10,12",
                     "000124,2010-03-02,2010-03-05,JDOE,,,,,7,,")

            w.Convert(w.Form.chkDocs)

            ' For 123 the zeros are dropped, Pages is 3, matching pages 10 through 12, the filing
            ' time is dropped from RecordDateTime, and the witness count is appended to Notes; 124
            ' gets one page and empty Notes and Consideration.
            Assert.Equal({"1|123|1|3|03/01/2010 00:00:00|03/04/2010 00:00:00|NICE HOUSE" & NL & "NUMBER OF WITNESSES: 2|1500.5|1|1|0", "2|124|1|1|03/02/2010 00:00:00|03/05/2010 00:00:00|||1|1|0"},
                         w.Rows("SELECT DocID, DocNumber, DepartmentID, Pages, DocumentDate, RecordDateTime, Notes, Consideration, CreatorID, PrintReturnLabel, eRecorded FROM Documents"))
            ' One user is made from the User column, with no full name, active and on cash drawer
            ' 1, and both documents point to it as creator.
            Assert.Equal({"JDOE||1|1"}, w.Rows("SELECT UserName, FullName, Active, CashDrawerID FROM Users"))
            ' No instrument list was loaded, so code WD becomes an instrument named by its code,
            ' and that addition is logged.
            Assert.Equal({"WD|WD"}, w.Rows("SELECT Name, Code FROM Instruments"))
            ' The primary instrument row keeps book and page; with no instrument code InstrumentID
            ' is 0, and the missing page stays empty.
            Assert.Equal({"1|1|12|10|1", "2|0|7||1"}, w.Rows("SELECT DocID, InstrumentID, Book, Page, IsPrimary FROM DocInstruments"))
            ' Each document gets a Converted then a Created event, with item type 2 and ItemID
            ' equal to its DocID.
            Assert.Equal({"Converted|1|2|1", "Created|1|2|1", "Converted|1|2|2", "Created|1|2|2"}, w.Rows("SELECT Title, UserID, ItemType, ItemID FROM EventLog"))
            Assert.Contains("123> Instrument not found. Added new instrument using code WD", w.Log)
        End Using
    End Sub

    <Fact>
    Public Sub LegalsStorePlattedAndUnplattedRowsOnTheirDocuments()
        Using w As New Workspace
            w.Execute("INSERT INTO Documents (DocNumber, DepartmentID, ReceiptID) VALUES ('123', 1, 0)")
            w.Source("CCCCAXREP_CCAXREP.TXT", "MunicipalityCode,MunicipalityDescription", "SPR,SPRINGFIELD")
            w.Source("CCCCAYREP_CCAYREP.TXT", "MunicipalityDescription,SubdivisionCode,SubdivisionDescription", "SPRINGFIELD,OAK,OAK HILLS")
            ' The platted row finds city 1 and subdivision 1 through their codes, and its block
            ' letter is appended to the block number, giving 12A.
            w.Source("CCCCA2CPP_CCA2CPP.TXT", "ReceivingNumber,SeqNumber,MunicipalityCode,SubdivisionCode,BlockNumber,BlockNumberLetter,LotNumber,LotNumberLetter,PlattedComments",
                     "123,1,SPR,OAK,12,A,7,,CORNER LOT")
            w.Source("CCCCA1CPP_CCA1CPP.TXT", "ReceivingNumber,SequenceNumber-Unplatted,Section,Township,North-LetterN,Range,West-LetterW,Comments,QuarterDescription",
                     "123,1,5,012,N,34,W,FARM,N/2 NE", "123,2,6,012,N,34,W,,")

            w.Convert(w.Form.chkSubdiv, w.Form.chkLegal)

            ' Unplatted rows pad the section to two digits and drop the township's leading zero,
            ' adding the direction letters to give 12N and 34W; Sort keeps counting after the
            ' platted row, from 1 to 3.
            Assert.Equal({"1|1|1|7|12A|||||CORNER LOT|1", "1|0|0|||12N|34W|05|N2NE4|FARM|2", "1|0|0|||12N|34W|06|||3"},
                         w.Rows("SELECT DocID, CityID, SubdivisionID, Lot, Block, Twp, Rge, Sec, Legal, Notes, Sort FROM Legals"))
        End Using
    End Sub

    <Fact>
    Public Sub PartiesAreStoredOnFoundDocumentsAndLoggedOtherwise()
        Using w As New Workspace
            w.Execute("INSERT INTO Documents (DocNumber, DepartmentID, ReceiptID) VALUES ('123', 1, 0)")
            ' The name suffix is appended to the grantor name, SortOrder follows the grantor
            ' sequence number, and receiving 999 has no document, so it is only logged.
            w.Source("CCCCALCPP_CCALCPP.TXT", "ReceivingNumber,SequenceNumber,GrantorSequenceNumber,NameSuffix,GrantorName-60",
                     "123,1,1,JR,SMITH JOHN", "123,1,2,,SMITH MARY", "999,1,1,,NOBODY")
            w.Source("CCCCAMCPP_CCAMCPP.TXT", "ReceivingNumber,SequenceNumber,GranteeSequenceNumber,NameSuffix,GranteeName-60", "123,1,1,,JONES BOB")

            w.Convert(w.Form.chkNames)

            ' Grantors are PartyType 1 and grantees PartyType 2.
            Assert.Equal({"1|SMITH JOHN JR|1|1", "1|SMITH MARY|1|2", "1|JONES BOB|2|1"}, w.Rows("SELECT DocID, PartyName, PartyType, SortOrder FROM Parties"))
            Assert.Contains("999> no document found for grantor NOBODY", w.Log)
        End Using
    End Sub

    <Fact>
    Public Sub PartyAddressesGoToTheDocumentsGrantee()
        Using w As New Workspace
            w.Execute("INSERT INTO Documents (DocNumber, DepartmentID, ReceiptID) VALUES ('123', 1, 0)")
            ' PartyID 1 is the grantor and 2 the grantee; the address row is expected on PartyID
            ' 2.
            w.Execute("INSERT INTO Parties (DocID, PartyName, PartyType, SortOrder) VALUES (1, 'SMITH', 1, 1), (1, 'JONES', 2, 1)")
            w.Source("rcgrna.txt", "DocNumber,GFlag,GRec,Addr1,Addr2,City,State,Zip", "000123,2,1,1 MAIN ST,APT 4,SPRINGFIELD,IL,627011234")

            w.Convert(w.Form.chkPartyAddress)

            Assert.Equal({"2|1 MAIN ST|APT 4|SPRINGFIELD|IL|62701-1234"}, w.Rows("SELECT PartyID, Address1, Address2, City, State, Zip FROM PartyAddresses"))
        End Using
    End Sub

    <Fact>
    Public Sub RelatedDocsLinkByIdOrKeepTheNumberOfAnUnknownDocument()
        Using w As New Workspace
            w.Execute("INSERT INTO Documents (DocNumber, DepartmentID, ReceiptID) VALUES ('123', 1, 0), ('45', 1, 0)")
            ' 00045 finds document 45 despite its zeros; 777 finds nothing and is kept as a
            ' number; 000999 has no document of its own and is logged.
            w.Source("rcxrf.txt", "DocNumber,RelatedDocNum", "000123,00045", "000123,777", "000999,45")

            w.Convert(w.Form.chkRelated)

            ' A found link stores its RelatedDocID and an empty number, an unknown one stores 0
            ' and the number, and the release flags start at 0.
            Assert.Equal({"2|1||0|0|0", "0|1|777|0|0|0"}, w.Rows("SELECT RelatedDocID, DocID, RelatedDocNumber, PartialRelease, FullRelease, Released FROM RelatedDocs"))
            Assert.Contains("DocNumber 999 no document found", w.Log)
        End Using
    End Sub

    <Fact>
    Public Sub AssessorNumbersKeepParcelsThatStartWithANumber()
        Using w As New Workspace
            w.Execute("INSERT INTO Documents (DocNumber, DepartmentID, ReceiptID) VALUES ('123', 1, 0)")
            ' A-12 starts with a letter and is dropped; 012-345 is kept with its leading zero.
            w.Source("rcpcl.txt", "DocNumber,Parcel", "000123,012-345", "000123,A-12")

            w.Convert(w.Form.chkParcel)

            Assert.Equal({"1|012-345|0"}, w.Rows("SELECT DocID, AssessorNumber, FromReceipt FROM AssessorNumbers"))
        End Using
    End Sub

    <Fact>
    Public Sub UccInstrumentsAddEachNameOnce()
        Using w As New Workspace
            ' FS2 repeats FS's description and is skipped, while the row with no code is still
            ' added with an empty Code.
            w.Source("UCAFREP_UCAFREP.TXT", "InstrumentCode,InstrumentDescription", "FS,FINANCING STATEMENT", "FS2,FINANCING STATEMENT", "AM,AMENDMENT", ",CONTINUATION")

            w.Convert(w.Form.chkUccInst)

            Assert.Equal({"FINANCING STATEMENT|FS", "AMENDMENT|AM", "CONTINUATION|"}, w.Rows("SELECT Name, Code FROM Instruments"))
        End Using
    End Sub

    <Fact>
    Public Sub UccDocumentsBecomeDocumentsWithFileNumberUserAndInstrument()
        Using w As New Workspace
            ' The repeated 500 row makes one document; 501 has neither UCC number nor instrument
            ' code, so its FileNumber is empty and its InstrumentID 0, and user ABC is created
            ' once.
            w.Source("UCABCPP_UCABCPP.TXT", "ReceivingNumber,ReceiptDate,Initials,UCCNumber,InstrumentCode", "500,2012-06-01,ABC,U-77,FS", "500,2012-06-01,ABC,U-77,FS", "501,2012-06-02,ABC,,")

            w.Convert(w.Form.chkUccDocs)

            ' Each UCC document gets one page, zero consideration and its receipt date at midnight
            ' as RecordDateTime.
            Assert.Equal({"500|1|1|06/01/2012 00:00:00|U-77|0|1", "501|1|1|06/02/2012 00:00:00||0|1"}, w.Rows("SELECT DocNumber, DepartmentID, Pages, RecordDateTime, FileNumber, Consideration, CreatorID FROM Documents"))
            Assert.Equal({"ABC"}, w.Rows("SELECT UserName FROM Users"))
            Assert.Equal({"FS"}, w.Rows("SELECT Code FROM Instruments"))
            Assert.Equal({"1|1", "2|0"}, w.Rows("SELECT DocID, InstrumentID FROM DocInstruments"))
            Assert.Equal({"Converted|1|2", "Created|1|2", "Converted|1|2", "Created|1|2"}, w.Rows("SELECT Title, UserID, ItemType FROM EventLog"))
        End Using
    End Sub

    <Fact>
    Public Sub UccDebtorsGetTheirAddressParsedFromTheLastLine()
        Using w As New Workspace
            w.Execute("INSERT INTO Documents (DocNumber, DepartmentID, ReceiptID) VALUES ('500', 1, 0)")
            ' The last filled address line is parsed: city, comma, state and zip split into three
            ' fields, while two bare words split into city and state with no zip; Address2 keeps
            ' the raw line.
            w.Source("UCAECPP_UCAECPP.TXT", "ReceivingNumber,SeqNumber,DebtorName,Address1,Address2,Address3,ZipCode", "500,1,ACME FARMS,RR 1,""SPRINGFIELD, IL 62701"",,", "500,2,SALEM FARMS,RR 2,SALEM TEXAS,,")

            w.Convert(w.Form.chkUCCDebtor)

            ' Debtors are PartyType 2, and SortOrder follows SeqNumber.
            Assert.Equal({"1|1|ACME FARMS|2|1", "2|1|SALEM FARMS|2|2"}, w.Rows("SELECT PartyID, DocID, PartyName, PartyType, SortOrder FROM Parties"))
            Assert.Equal({"1|RR 1|SPRINGFIELD, IL 62701|SPRINGFIELD|IL|62701", "2|RR 2|SALEM TEXAS|SALEM|TEXAS|"}, w.Rows("SELECT PartyID, Address1, Address2, City, State, Zip FROM PartyAddresses"))
        End Using
    End Sub

    <Fact>
    Public Sub UccSecuredPartiesTakeAMissingStateFromTheZipCode()
        Using w As New Workspace
            w.Execute("INSERT INTO Documents (DocNumber, DepartmentID, ReceiptID) VALUES ('500', 1, 0)")
            ' The first party's zip is in ZipCodes, so its missing state IL comes from that table;
            ' the second has no zip and takes TEXAS from its own address line.
            w.Execute("INSERT INTO ZipCodes (Zip, City, State) VALUES ('62701', 'SPRINGFIELD', 'IL')")
            w.Source("UCADCPP_UCADCPP.TXT", "ReceivingNumber,SeqNumber,SecuredPartyName,Address1,Address2,Address3,ZipCode", "500,1,FIRST BANK,PO BOX 9,SPRINGFIELD,,62701", "500,2,TEXAS BANK,1 MAIN ST,SPRINGFIELD TEXAS,,")

            w.Convert(w.Form.chkUCCSecured)

            Assert.Equal({"1|FIRST BANK|1|1", "1|TEXAS BANK|1|2"}, w.Rows("SELECT DocID, PartyName, PartyType, SortOrder FROM Parties"))
            Assert.Equal({"1|PO BOX 9|SPRINGFIELD|SPRINGFIELD|IL|62701", "2|1 MAIN ST|SPRINGFIELD TEXAS|SPRINGFIELD|TEXAS|"}, w.Rows("SELECT PartyID, Address1, Address2, City, State, Zip FROM PartyAddresses"))
        End Using
    End Sub

    <Fact>
    Public Sub UccCollateralStoresVehiclesAndJoinsOtherNotesByDocument()
        Using w As New Workspace
            w.Execute("INSERT INTO Documents (DocNumber, DepartmentID, ReceiptID) VALUES ('500', 1, 0), ('501', 1, 0)")
            w.Source("UCAICPP_UCAICPP.TXT", "ReceivingNumber,VehicleYear,VehicleMake,VIN,VehicleModel", "500,1999,FORD,1FT123,F150")
            ' Note rows come out of sequence and are joined per document in SeqNumber order; 502
            ' has no document and an empty note, and yields no row.
            w.Source("UCACCPP_UCACCPP.TXT", "ReceivingNumber,SeqNumber,Notes", "500,2,BARN", "500,1,TRACTOR", "501,1,CROPS", "502,1,")

            w.Convert(w.Form.chkUccCollateral)

            ' The vehicle row keeps year, make and VIN and puts the model into Notes after "Model:
            ' ".
            Assert.Equal({"1|1999|FORD|1FT123|Model: F150", "1||||TRACTOR" & NL & "BARN", "2||||CROPS"},
                         w.Rows("SELECT DocID, Yr, Make, VIN, Notes FROM Collateral"))
        End Using
    End Sub

    <Fact>
    Public Sub UccConsiderationSetsTheLoanAmount()
        Using w As New Workspace
            w.Execute("INSERT INTO Documents (DocNumber, DepartmentID, ReceiptID, Consideration) VALUES ('500', 1, 0, 0), ('501', 1, 0, 0)")
            w.Source("UCAHCPP_UCAHCPP.TXT", "ReceivingNumber,LoanAmount", "500,2500.75", "501,0")

            w.Convert(w.Form.chkUccConsideration)

            ' The loan amount replaces Consideration, and a zero amount stays 0.
            Assert.Equal({"2500.75", "0"}, w.Rows("SELECT Consideration FROM Documents"))
        End Using
    End Sub

    <Fact>
    Public Sub UccNotesAddCommentsAndKeepClashingValuesInTheNotes()
        Using w As New Workspace
            w.Execute("INSERT INTO Documents (DocNumber, DepartmentID, ReceiptID, Notes, FileNumber, Consideration, UCCDesc) VALUES ('500', 1, 0, 'OLD', 'L1', 0, '')")
            w.Source("UCALCPP_UCALCPP.TXT", "ReceivingNumber,Comment", "500,SEE FILE")
            ' The lien row with no receiving number is ignored.
            w.Source("UCAMCPP_UCAMCPP.TXT", "ReceivingNumber,LienSerialNumber,LienAmount,CertificateDate", "500,L2,900,2012-06-01", ",L3,50,2013-01-01")

            w.Convert(w.Form.chkUccNotes)

            ' The comment is appended to OLD; lien serial L2 clashes with the stored FileNumber
            ' L1, so L1 stays and L2 goes into Notes, while the amount and certificate date fill
            ' Consideration and UCCDesc.
            Assert.Equal({"OLD" & NL & "SEE FILE" & NL & "LIEN SERIAL NUMBER: L2|L1|900|2012-06-01"}, w.Rows("SELECT Notes, FileNumber, Consideration, UCCDesc FROM Documents"))
        End Using
    End Sub

    <Fact>
    Public Sub ReceiptsAreMadeFromEachDocumentWithoutOne()
        Using w As New Workspace
            w.Execute("INSERT INTO Documents (DocNumber, DepartmentID, ReceiptID, RecordDateTime, FileNumber, ReceivedFrom, ReturnTo) VALUES " &
                      "('123', 1, 0, '2010-03-04 14:15:00', '0', 'ACME TITLE', 'JOHN SMITH'), ('124', 1, 9, '2010-03-05 09:00:00', '', '', '')")
            ' The grantor with SortOrder 1 is inserted after the one with SortOrder 2, so the
            ' receipt's Grantor shows that the lowest SortOrder wins, not insertion order.
            w.Execute("INSERT INTO Parties (DocID, PartyName, PartyType, SortOrder) VALUES (1, 'SECOND', 1, 2), (1, 'FIRST', 1, 1), (1, 'BUYER', 2, 1)")

            w.Convert(w.Form.chkReceipt)

            ' Only 123 had ReceiptID 0; its receipt takes the document number, record time,
            ' received-from and return-to, and FileNumber '0' becomes an empty FileNo.
            Assert.Equal({"1|123|03/04/2010 14:15:00|ACME TITLE|JOHN SMITH||FIRST|BUYER"},
                         w.Rows("SELECT ReceiptID, ReceiptNumber, ReceiptDateTime, ReceivedFrom, ReturnedTo, FileNo, Grantor, Grantee FROM Receipts"))
            ' 123 now points to new receipt 1, while 124 keeps receipt 9.
            Assert.Equal({"1", "9"}, w.Rows("SELECT ReceiptID FROM Documents"))
        End Using
    End Sub

    <Fact>
    Public Sub MarriageLicensesBecomeDocumentsWithGroomAndBride()
        Using w As New Workspace
            w.Execute("INSERT INTO Documents (DocNumber, DepartmentID, ReceiptID) VALUES ('ML1', 1, 0)")
            ' ML1 already exists and is only logged; ML2's divorce date is not a date and is
            ' logged, and its birth date fields hold no dates either.
            w.Source("MARRIAGELIC.TXT", "DocNumber,RecordingDate,DocDate,GroomName,BrideName,Comments,NumPages,GroomDivorcedDate,GroomDateOfBirth,BrideDateOfBirth",
                     "ML1,SOMEDAY,2015-04-30,OLD GROOM,OLD BRIDE,,,,,",
                     "ML2,2015-05-02 11:30:00,2015-05-01,JOHN DOE,JANE ROE,CHAPEL,2,SOMETIME,UNKNOWN,UNKNOWN")

            w.Convert(w.Form.chkML)

            ' ML1 keeps its empty fields; ML2 keeps its recording time, with Comments as Notes and
            ' NumPages as Pages.
            Assert.Equal({"ML1||||", "ML2|05/02/2015 11:30:00|05/01/2015 00:00:00|CHAPEL|2"}, w.Rows("SELECT DocNumber, RecordDateTime, DocumentDate, Notes, Pages FROM Documents"))
            Assert.Equal({"2|JOHN DOE|1|1", "2|JANE ROE|2|1"}, w.Rows("SELECT DocID, PartyName, PartyType, SortOrder FROM Parties"))
            Assert.Equal({"2|1"}, w.Rows("SELECT DocID, InstrumentID FROM DocInstruments"))
            ' The MARRIAGE LIC instrument is created as ID 1 and linked to the new document 2,
            ' whose groom and bride are parties of type 1 and 2.
            Assert.Equal({"MARRIAGE LIC|MARRIAGE LIC"}, w.Rows("SELECT Name, Code FROM Instruments"))
            Assert.Equal({"Converted|2", "Created|2"}, w.Rows("SELECT Title, ItemID FROM EventLog"))
            Assert.Contains("ML1> document already exists", w.Log)
            Assert.Contains("ML2> Invalid groom divorce date: SOMETIME", w.Log)
        End Using
    End Sub

End Class
