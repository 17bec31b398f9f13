Imports System.Data.OleDb
Imports ConversionStorage.Domain

Namespace Global.ConversionStorage

    ''' <summary>
    ''' Stores the conversion's rows in the recording database. CreateConnectionString must run
    ''' first; every store then opens its own connection, and a store that fails throws.
    ''' </summary>
    Public Class DataController
        ''' <summary>
        ''' Set once by CreateConnectionString and read by Execute on every call, so all ten
        ''' providers write to the same database, and calling CreateConnectionString again sends
        ''' every later store to the new server and database.
        ''' </summary>
        Private Shared mConnectionString As String

        ''' <summary>
        ''' Each provider is a shared instance created when DataController is first used. The
        ''' providers hold no state of their own and only forward their statement and values to
        ''' Execute.
        ''' </summary>
        Public Shared ReadOnly Instruments As New InstrumentProvider
        Public Shared ReadOnly Users As New UserProvider
        Public Shared ReadOnly Documents As New DocumentProvider
        Public Shared ReadOnly EventLogProvider As New EventLogProvider
        Public Shared ReadOnly DocumentInstruments As New DocumentInstrumentProvider
        Public Shared ReadOnly Parties As New PartyProvider
        Public Shared ReadOnly PartyAddresses As New PartyAddressProvider
        Public Shared ReadOnly Collaterals As New CollateralProvider
        Public Shared ReadOnly Legals As New LegalProvider
        Public Shared ReadOnly Images As New ImageProvider

        Public Shared Sub CreateConnectionString(ByVal server As String, ByVal database As String)
            ' SSPI means the connection signs in with the Windows account of the running process,
            ' so the string carries no user name or password. The server and database values are
            ' inserted exactly as they are passed in.
            mConnectionString = "Provider=SQLOLEDB.1;Persist Security Info=False;Integrated Security=SSPI;Initial Catalog=" & database & ";Data Source=" & server & ";"
        End Sub

        ''' <summary>
        ''' Runs one statement whose "?" placeholders take the values in order; Nothing is
        ''' written as NULL.
        ''' </summary>
        Friend Shared Sub Execute(ByVal sql As String, ByVal ParamArray values() As Object)
            ' Each statement gets its own connection, so no transaction spans two stores. The
            ' Using block closes the connection even when ExecuteNonQuery throws, and the
            ' exception still reaches the caller.
            Using con As New OleDbConnection, cmd As New OleDbCommand
                con.ConnectionString = mConnectionString
                con.Open()
                cmd.Connection = con
                cmd.CommandText = sql
                ' OLE DB binds "?" parameters by position, not by name, so the "?" name passed to
                ' AddWithValue does not matter and the values must follow the order of the
                ' placeholders. An empty Date? or Decimal? boxes to Nothing and is sent as DBNull.
                For Each value In values
                    cmd.Parameters.AddWithValue("?", If(value, DBNull.Value))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Sub
    End Class

    Public Class InstrumentProvider
        ''' <summary>
        ''' A new instrument is an active document type shown on every tab, with no release and no
        ''' restriction.
        ''' </summary>
        Public Sub StoreInstrument(ByVal inst As Instrument)
            ' The five placeholders take Name, Code, BookTypeID, Party1 and Party2 in that order.
            ' The eight literal flags fill the rest of the columns, so exactly five values must be
            ' passed.
            DataController.Execute("INSERT INTO Instruments ([Name], [Code], [BookTypeID], [Party1], [Party2], " & _
                "IsDocumentType, Active, CanRelease, Restricted, ShowMainTab, ShowFeeTab, ShowRelatingTab, ShowLegalsTab) " & _
                "VALUES (?, ?, ?, ?, ?, 1, 1, 0, 0, 1, 1, 1, 1)", inst.Name, inst.Code, inst.BookTypeID, inst.Party1, inst.Party2)
        End Sub

        ''' <summary>
        ''' Each instrument is stored with its own Execute call, so if the third of five throws, the
        ''' first two stay stored and the last two are never attempted. An empty list writes
        ''' nothing.
        ''' </summary>
        Public Sub StoreInstruments(ByVal insts As List(Of Instrument))
            For Each inst In insts
                StoreInstrument(inst)
            Next
        End Sub
    End Class

    Public Class UserProvider
        ''' <summary>
        ''' A new user is active, with cash drawer 1.
        ''' </summary>
        Public Sub StoreUser(ByVal user As User)
            ' The password is bound exactly as it is given, and a Title left as Nothing is written
            ' as NULL.
            DataController.Execute("INSERT INTO Users ([UserName], [FullName], [Title], [Password], [Active], [CashDrawerID]) VALUES (?, ?, ?, ?, 1, 1)", _
                user.UserName, user.FullName, user.Title, user.Password)
        End Sub
    End Class

    Public Class DocumentProvider
        ''' <summary>
        ''' The creator is also recorded as the last user to modify the document; the return label
        ''' is flagged on and eRecorded is 0.
        ''' </summary>
        Public Sub StoreDocument(ByVal doc As Document)
            ' There are 31 columns, with 29 placeholders plus the literals 1 and 0 in positions 21
            ' and 22. CreatorID is passed twice, as values 18 and 20. To add a column, insert the
            ' column, its "?" and its value at the same position in all three lists.
            DataController.Execute("INSERT INTO Documents ([DocNumber], [DepartmentID], [Pages], [DocumentDate], [RecordDateTime], " & _
                "[CustomerID], [Notes], [Consideration], [UCCDesc], [ReturnTo], [ReturnAdd1], [ReturnAdd2], [ReturnCity], " & _
                "[ReturnState], [ReturnZip], [DateReturned], [CreateDateTime], [CreatorID], [LastModDateTime], [LastModID], " & _
                "[PrintReturnLabel], [eRecorded], [ReceiptID], [FileNumber], [OldDocNumber], [Paid], [eVendorID], [ReceivedFrom], " & _
                "[TitleNumber], [ReleasedBy], " & _
                "[DateValidated]) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, 1, 0, ?, ?, ?, ?, ?, ?, ?, ?, ?)", _
                doc.DocNum, doc.DeptID, doc.Pages, doc.DocDate, doc.RecDateTime, doc.CustID, doc.Notes, doc.Consideration, _
                doc.UCCDesc, doc.ReturnTo, doc.ReturnAddress1, doc.ReturnAddress2, doc.ReturnCity, doc.ReturnState, _
                doc.ReturnZip, doc.DateReturned, doc.DateCreated, doc.CreatorID, doc.DateModified, doc.CreatorID, _
                doc.ReceiptID, doc.FileNumber, doc.OldDocNumber, doc.Paid, doc.eVendorID, doc.ReceivedFrom, doc.TitleNumber, _
                doc.ReleasedBy, doc.DateValidated)
        End Sub
    End Class

    Public Class EventLogProvider
        ''' <summary>
        ''' Every log is stored with its own Execute call, so a failure stops the loop after the
        ''' earlier entries have been written. An empty EventDateTime is written as NULL.
        ''' </summary>
        Public Sub StoreEventLogs(ByVal logs As List(Of EventLog))
            For Each log In logs
                DataController.Execute("INSERT INTO EventLog ([Title], [UserID], [EventDateTime], [Details], [ItemType], [ItemID], [Workstation]) " & _
                    "VALUES (?, ?, ?, ?, ?, ?, ?)", log.Title, log.UserID, log.EventDateTime, log.Details, log.ItemType, log.ItemID, log.WorkStation)
            Next
        End Sub
    End Class

    Public Class DocumentInstrumentProvider
        ''' <summary>
        ''' The document's one instrument is its primary one.
        ''' </summary>
        Public Sub StoreDocumentInstrument(ByVal docInst As DocumentInstrument)
            ' Book and Page are bound as strings, so leading zeros and non-numeric text are kept
            ' as given.
            DataController.Execute("INSERT INTO DocInstruments ([DocID], [InstrumentID], [Book], [Page], [IsPrimary]) VALUES (?, ?, ?, ?, 1)", _
                docInst.DocumentId, docInst.InstrumentId, docInst.Book, docInst.Page)
        End Sub
    End Class

    Public Class PartyProvider
        Public Sub StoreParty(ByVal party As Party)
            ' PartyType is written as the plain integer on the object, and nothing checks it
            ' against any enum.
            DataController.Execute("INSERT INTO Parties (DocID, PartyName, PartyType, SortOrder) VALUES (?, ?, ?, ?)", _
                party.DocumentID, party.PartyName, party.PartyType, party.SortOrder)
        End Sub
    End Class

    Public Class PartyAddressProvider
        Public Sub StorePartyAddress(ByVal address As PartyAddress)
            ' None of the store methods return the new row's id, so the caller must already have
            ' PartyID (and DocID for the other child rows).
            DataController.Execute("INSERT INTO PartyAddresses ([PartyID], [Address1], [Address2], [City], [State], [Zip]) VALUES (?, ?, ?, ?, ?, ?)", _
                address.PartyID, address.Address1, address.Address2, address.City, address.State, address.Zip)
        End Sub
    End Class

    Public Class CollateralProvider
        Public Sub StoreCollateral(ByVal collateral As Collateral)
            DataController.Execute("INSERT INTO Collateral (DocID, Yr, Make, VIN, Notes) VALUES (?, ?, ?, ?, ?)", _
                collateral.DocID, collateral.Yr, collateral.Make, collateral.VIN, collateral.Notes)
        End Sub
    End Class

    Public Class LegalProvider
        Public Sub StoreLegal(ByVal legal As Legal)
            ' Fifteen columns match fifteen values in order. The column Sort takes
            ' legal.LegalSort.
            DataController.Execute("INSERT INTO Legals (DocID, CityID, SubdivisionID, Lot, Block, Twp, Rge, Sec, Legal, Notes, " & _
                "Custom1, Custom2, Custom3, Sort, SurveyName) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)", _
                legal.DocID, legal.CityID, legal.SubdivisionID, legal.Lot, legal.Block, legal.Twp, legal.Rge, legal.Sec, _
                legal.Legal, legal.Notes, legal.Custom1, legal.Custom2, legal.Custom3, legal.LegalSort, legal.SurveyName)
        End Sub
    End Class

    Public Class ImageProvider
        Public Sub StoreImage(ByVal image As Image)
            ' Only the path, file name and page number are written, not the image content.
            DataController.Execute("INSERT INTO Images (DocID, RelativePath, FileName, PageNumber) VALUES (?, ?, ?, ?)", _
                image.DocID, image.RelativePath, image.FileName, image.PageNumber)
        End Sub
    End Class

End Namespace
