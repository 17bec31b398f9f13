''' <summary>
''' Rows the conversion writes to the recording database, one class a table.
''' </summary>
Namespace Global.ConversionStorage.Domain

    ''' <summary>
    ''' Its single value, 2, is the same number as DocumentPartyType.secondPartyGrantees.
    ''' Party.PartyType is an Integer, so whichever enum is used, only the number is stored.
    ''' </summary>
    Public Enum PartyType
        DebtorParty = 2
    End Enum

    Public Class Instrument
        Public Property Name As String
        Public Property Code As String
        Public Property BookTypeID As Integer
        Public Property Party1 As String
        Public Property Party2 As String
    End Class

    Public Class User
        Public Property UserName As String
        Public Property FullName As String
        Public Property Title As String
        Public Property Password As String
    End Class

    ''' <summary>
    ''' Date? and Decimal? properties left empty reach the database as NULL through Execute.
    ''' Non-nullable properties such as DeptID, Pages, DateCreated and Paid are always written, as
    ''' their type's default value if they were never set.
    ''' </summary>
    Public Class Document
        Public Property DocNum As String
        Public Property DocDate As Date?
        Public Property RecDateTime As Date?
        Public Property DeptID As Integer
        Public Property Consideration As Decimal?
        Public Property Notes As String
        Public Property CreatorID As Integer
        Public Property DateCreated As Date
        Public Property DateModified As Date
        Public Property DateReturned As Date?
        Public Property DateValidated As Date?
        Public Property Pages As Integer
        Public Property CustID As Integer
        Public Property UCCDesc As String
        Public Property ReturnTo As String
        Public Property ReturnAddress1 As String
        Public Property ReturnAddress2 As String
        Public Property ReturnCity As String
        Public Property ReturnState As String
        Public Property ReturnZip As String
        Public Property FileNumber As String
        Public Property OldDocNumber As String
        ''' <summary>
        ''' Unlike Consideration, Paid is not nullable, so an unset Paid is stored as 0 rather than
        ''' NULL.
        ''' </summary>
        Public Property Paid As Decimal
        Public Property eVendorID As Integer
        Public Property ReceivedFrom As String
        Public Property TitleNumber As String
        Public Property ReleasedBy As String
        Public Property ReceiptID As Integer
    End Class

    ''' <summary>
    ''' ItemType is an Integer. EventLogItem.Document and LogItemType.MainDocument both equal 2, so
    ''' either one gives the same stored value.
    ''' </summary>
    Public Class EventLog
        Public Property Title As String
        Public Property Details As String
        Public Property ItemType As Integer
        Public Property EventDateTime As Date?
        Public Property UserID As Integer
        Public Property ItemID As Integer
        Public Property WorkStation As String
    End Class

    ''' <summary>
    ''' Book and Page are strings so that blank or non-numeric references survive unchanged.
    ''' DocumentId must point at a document that is already stored.
    ''' </summary>
    Public Class DocumentInstrument
        Public Property DocumentId As Integer
        Public Property InstrumentId As Integer
        Public Property Book As String
        Public Property Page As String
    End Class

    Public Class Party
        Public Property DocumentID As Integer
        Public Property PartyName As String
        Public Property PartyType As Integer
        Public Property SortOrder As Integer
    End Class

    Public Class PartyAddress
        Public Property PartyID As Integer
        Public Property Address1 As String
        Public Property Address2 As String
        Public Property City As String
        Public Property State As String
        Public Property Zip As String
    End Class

    Public Class Collateral
        Public Property DocID As Integer
        ''' <summary>
        ''' The year is text, so a value such as "97" is stored as written and never parsed.
        ''' </summary>
        Public Property Yr As String
        Public Property Make As String
        Public Property VIN As String
        Public Property Notes As String
    End Class

    Public Class Legal
        Public Property DocID As Integer
        Public Property CityID As Integer
        Public Property SubdivisionID As Integer
        Public Property Lot As String
        Public Property Block As String
        Public Property Twp As String
        Public Property Rge As String
        Public Property Sec As String
        Public Property Legal As String
        Public Property Notes As String
        Public Property Custom1 As String
        Public Property Custom2 As String
        Public Property Custom3 As String
        ''' <summary>
        ''' StoreLegal writes this into the Sort column, not into a column named LegalSort.
        ''' </summary>
        Public Property LegalSort As Integer
        Public Property SurveyName As String
    End Class

    Public Class Image
        Public Property DocID As Integer
        Public Property RelativePath As String
        Public Property FileName As String
        Public Property PageNumber As Integer
    End Class

    Public Class RelatedDocument
        Public Property RelatedDocNumber As String
        Public Property RelatedBook As String
        Public Property RelatedPage As String
    End Class

    Public Class AssessorNumber
        Public Property AssessorNumber As String
    End Class

End Namespace

Namespace Global.ConversionStorage.Domain.Enumerations

    ''' <summary>
    ''' Names are kept as they stand. The grantor and grantee sides are 1 and 2.
    ''' </summary>
    Public Enum DocumentPartyType
        firstPartyGrantors = 1
        secondPartyGrantees = 2
    End Enum

End Namespace

Namespace Global.ConversionStorage.Core

    ''' <summary>
    ''' MainDocument is 2, the ItemType value the event-log entries use for a document.
    ''' </summary>
    Public Enum LogItemType
        MainDocument = 2
    End Enum

End Namespace
