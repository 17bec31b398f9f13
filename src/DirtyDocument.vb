Imports ConversionStorage.Domain

''' <summary>
''' Flat holder for one legacy record's raw values. Land-document fields (parties, legals, fees) and
''' marriage-licence fields sit side by side, and a record fills only those its type uses. Most
''' dates stay as strings; only the six nullable-date properties are typed.
''' </summary>
Public Class DirtyDocument

    ''' <summary>
    ''' Backing fields for the date properties. Their setters ignore Nothing, so a stored date
    ''' cannot be cleared through the property; a later Nothing assignment leaves the earlier date
    ''' in place.
    ''' </summary>
    Private _returnDate As Nullable(Of Date)
    Private _ceremonyDate As Nullable(Of Date)
    Private _groomDOB As Nullable(Of Date)
    Private _brideDOB As Nullable(Of Date)
    Private _groomDivorceDate As Nullable(Of Date)
    Private _brideDivorceDate As Nullable(Of Date)

    Public Property DocumentType() As String
    Public Property DocNumber() As String
    Public Property ReceiptNumber() As String
    Public Property Version() As String
    Public Property ExternalId() As String
    Public Property WorkflowEventId() As String
    Public Property WorkflowStatus() As String
    ''' <summary>
    ''' An unset Int32 reads as 0, not Nothing.
    ''' </summary>
    Public Property WfStatusDate() As String
    Public Property InstID() As Int32
    Public Property UserID() As Int32
    Public Property ReturnAdd1() As String
    Public Property ReturnAdd2() As String
    Public Property ReturnAdd3() As String
    Public Property ReturnAdd4() As String
    Public Property RecordDateTime() As String
    Public Property DocDate() As String
    ''' <summary>
    ''' When no date was stored, the getter falls through to the Nullable default, so callers get
    ''' Nothing rather than an exception.
    ''' </summary>
    Public Property ReturnDate() As Nullable(Of Date)
        Get
            If _returnDate.HasValue Then
                Return _returnDate.Value
            End If
        End Get
        Set(value As Nullable(Of Date))
            If value.HasValue Then
                _returnDate = value
            End If
        End Set
    End Property
    Public Property Return1() As String
    Public Property Return2() As String
    Public Property Return3() As String
    Public Property Return4() As String
    Public Property ML() As String
    Public Property ScanDate() As String
    ''' <summary>
    ''' An unset Decimal reads as 0, the same as a real zero.
    ''' </summary>
    Public Property TotalFees() As Decimal
    Public Property DocumentaryFee() As Decimal
    Public Property RecFee() As Decimal
    Public Property RecordingFee() As Decimal
    Public Property SurchargeFee() As Decimal
    Public Property Consideration() As Decimal
    Public Property Pages() As Int32
    Public Property ScanPages() As Int32
    Public Property Notes() As String
    Public Property Image() As String
    Public Property Book() As String
    Public Property BookPage() As String
    Public Property RecordingCountyFileNumber() As String
    Public Property CeremonyDate() As Nullable(Of Date)
        Get
            If _ceremonyDate.HasValue Then
                Return _ceremonyDate.Value
            End If
        End Get
        Set(value As Nullable(Of Date))
            If value.HasValue Then
                _ceremonyDate = value
            End If
        End Set
    End Property
    Public Property RecordingCountyName() As String
    Public Property CeremonyType() As String
    Public Property AreApplicantsRelated() As String
    Public Property HowRelated() As String
    Public Property GroomFirstName() As String
    Public Property GroomMiddleName() As String
    Public Property GroomLastName() As String
    Public Property BrideFirstName() As String
    Public Property BrideMiddleName() As String
    Public Property BrideLastName() As String
    Public Property BrideLastNameAtBirth() As String
    Public Property GroomSSN() As String
    Public Property BrideSSN() As String
    Public Property GroomStreetAddress() As String
    Public Property BrideStreetAddress() As String
    Public Property GroomCity() As String
    Public Property BrideCity() As String
    Public Property GroomState() As String
    Public Property BrideState() As String
    Public Property GroomZip() As String
    Public Property BrideZip() As String
    Public Property GroomPOB() As String
    Public Property BridePOB() As String
    Public Property GroomDOB() As Nullable(Of Date)
        Get
            If _groomDOB.HasValue Then
                Return _groomDOB.Value
            End If
        End Get
        Set(value As Nullable(Of Date))
            If value.HasValue Then
                _groomDOB = value
            End If
        End Set
    End Property
    Public Property BrideDOB() As Nullable(Of Date)
        Get
            If _brideDOB.HasValue Then
                Return _brideDOB
            End If
        End Get
        Set(value As Nullable(Of Date))
            If value.HasValue Then
                _brideDOB = value
            End If
        End Set
    End Property
    Public Property GroomDivorceDate() As Nullable(Of Date)
        Get
            If _groomDivorceDate.HasValue Then
                Return _groomDivorceDate.Value
            End If
        End Get
        Set(value As Nullable(Of Date))
            If value.HasValue Then
                _groomDivorceDate = value
            End If
        End Set
    End Property
    Public Property BrideDivorceDate() As Nullable(Of Date)
        Get
            If _brideDivorceDate.HasValue Then
                Return _brideDivorceDate.Value
            End If
        End Get
        Set(value As Nullable(Of Date))
            If value.HasValue Then
                _brideDivorceDate = value
            End If
        End Set
    End Property
    Public Property GroomProofType() As Int32
    Public Property BrideProofType() As Int32
    Public Property GroomBirthCity() As String
    Public Property GroomBirthState() As String
    Public Property BrideBirthCity() As String
    Public Property BrideBirthState() As String
    Public Property GroomCourtType() As String
    Public Property BrideCourtType() As String
    Public Property GroomDivorcePlace() As String
    Public Property BrideDivorcePlace() As String
    Public Property GroomOtherSpecify() As String
    Public Property BrideOtherSpecify() As String
    Public Property GroomEndReasonID() As Int32
    Public Property BrideEndReason() As Int32
    Public Property GroomFatherName() As String
    Public Property GroomMotherName() As String
    Public Property GroomGuardianName() As String
    Public Property BrideFatherName() As String
    Public Property BrideMotherName() As String
    Public Property BrideGuardianName() As String
    Public Property GroomFatherCity() As String
    Public Property GroomFatherState() As String
    Public Property GroomMotherCity() As String
    Public Property GroomMotherState() As String
    Public Property GroomGuardianCity() As String
    Public Property GroomGuardianState() As String
    Public Property BrideFatherCity() As String
    Public Property BrideFatherState() As String
    Public Property BrideMotherCity() As String
    Public Property BrideMotherState() As String
    Public Property BrideGuardianCity() As String
    Public Property BrideGuardianState() As String
    ''' <summary>
    ''' List properties start as empty lists, so a new instance can be enumerated or added to
    ''' without a null check.
    ''' </summary>
    Public Property Grantees() As New List(Of Party)
    Public Property Grantors() As New List(Of Party)
    Public Property Legal() As New List(Of Legal)
    Public Property Subdiv() As New List(Of Legal)
    Public Property SubCondo() As New List(Of Legal)
    Public Property LegalNotes() As String
    Public Property RelatedDoc() As New List(Of RelatedDocument)
    Public Property RelatedBookPage() As New List(Of RelatedDocument)
    Public Property RelatedBook() As New List(Of RelatedDocument)
    Public Property RelatedPage() As New List(Of RelatedDocument)
    Public Property ParcelNumber() As New List(Of AssessorNumber)
    Public Property ImageID() As New List(Of String)
    Public Property ErrorLog() As String

    ''' <summary>
    ''' Returns Nothing for Nothing, empty, whitespace-only or unparseable text, and does not throw.
    ''' </summary>
    Public Function GetNullableDate(ByVal dateToConvert As String) As Date?
        Dim dt As Date? = Nothing
        ' Convert the date. If the date cannot be converted, set it to null.
        Dim temporaryDate As Date
        ' TryParse reads the text in the current culture, so "03/04/2001" becomes March 4 under
        ' en-US settings and April 3 under en-GB.
        If (Not String.IsNullOrEmpty(dateToConvert)) AndAlso (DateTime.TryParse(dateToConvert, temporaryDate)) Then
            dt = temporaryDate
        End If

        Return dt
    End Function
End Class
