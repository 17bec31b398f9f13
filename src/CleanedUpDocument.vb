''' <summary>
''' Each nullable date or amount below keeps its value in a private field, and assigning Nothing is
''' ignored, so a set value cannot be cleared afterwards.
''' </summary>
Public Class CleanedUpDocument
    Public Property DocNumber As String
    Public Property DeptID As Integer
    Public Property RecordDateTime As Date?
        Get
            ' Returning Nothing from a Date? property gives a null value, not Date.MinValue, so
            ' callers can tell an unset date apart.
            If _recordDateTime.HasValue Then Return _recordDateTime.Value

            Return Nothing
        End Get
        Set(value As Date?)
            ' A null assignment leaves any earlier value in place.
            If value.HasValue Then _recordDateTime = value.Value
        End Set
    End Property
    Public Property Instrument As String
    Public Property CustID As Integer
    Public Property ReceiptID As Integer
    Public Property DocDate As Date?
        Get
            If _docDate.HasValue Then Return _docDate.Value

            Return Nothing
        End Get
        Set(value As Date?)
            If value.HasValue Then _docDate = value.Value
        End Set
    End Property
    Public Property UserID As Integer 'Person that checked in document.
    Public Property ReceivedFrom As String    'Person that dropped off document.
    Public Property ReturnAdd1 As String      'Return address of person who dropped off document.
    Public Property ReturnAdd2 As String 'Return address of person who dropped off document.
    Public Property ReturnCity As String 'Return address of person who dropped off document.
    Public Property ReturnState As String 'Return address of person who dropped off document.
    Public Property ReturnZip As String 'Return address of person who dropped off document.
    Public Property ReturnTo As String 'Name\Title to return to when document is lost.
    ''' <summary>
    ''' TotalFees and Paid are plain decimals, so unset values read as 0, unlike Consideration.
    ''' </summary>
    Public Property TotalFees As Decimal
    ''' <summary>
    ''' Consideration follows the same rule: null writes are skipped, and an unset amount reads as
    ''' Nothing rather than zero.
    ''' </summary>
    Public Property Consideration As Decimal?   'Consideration amount for rous.
        Get
            If _consideration.HasValue Then Return _consideration

            Return Nothing
        End Get
        Set(value As Decimal?)
            If value.HasValue Then _consideration = value
        End Set
    End Property
    Public Property Pages As Integer
    Public Property Notes As String
    Public Property FileNumber As String
    Public Property ReturnDate As Date?
        Get
            If _returnDate.HasValue Then Return _returnDate

            Return Nothing
        End Get
        Set(value As Date?)
            If value.HasValue Then _returnDate = value
        End Set
    End Property
    Public Property Paid As Decimal
    Public Property UCCDesc As String
    Public Property ReleasedBy As String
    Public Property TitleNumber As String
    Public Property CreatorID As Integer
    Public Property LastModID As Integer
    Public Property ValidatedDate As Date?
        Get
            If _validatedDate.HasValue Then Return _validatedDate.Value

            Return Nothing
        End Get
        Set(value As Date?)
            If value.HasValue Then _validatedDate = value.Value
        End Set
    End Property
    Public Property CreateDateTime As Date?
        Get
            If _createDateTime.HasValue Then Return _createDateTime.Value

            Return Nothing
        End Get
        Set(value As Date?)
            If value.HasValue Then _createDateTime = value.Value
        End Set
    End Property
    Public Property LastModDateTime As Date?
        Get
            If _lastModDateTime.HasValue Then Return _lastModDateTime.Value

            Return Nothing
        End Get
        Set(value As Date?)
            If value.HasValue Then _lastModDateTime = value.Value
        End Set
    End Property
    ''' <summary>
    ''' Unset flags read as False and unset IDs as 0, not as missing.
    ''' </summary>
    Public Property Exempt As Boolean
    Public Property Charged As Boolean
    Public Property ERecorded As Boolean
    Public Property EVendorID As Integer

    ''' <summary>
    ''' These fields are written only through the setters above, and only with non-null values.
    ''' </summary>
    Private _recordDateTime As Date?
    Private _docDate As Date?
    Private _consideration As Decimal?   'Consideration amount for rous.
    Private _returnDate As Date?
    Private _validatedDate As Date?
    Private _createDateTime As Date?
    Private _lastModDateTime As Date?
End Class
