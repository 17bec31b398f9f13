Public Class CleanedUpLegal

    Public Property DocNumber As String
    Public Property CityName As String
    Public Property CityID As Integer
    Public Property SubdivisionName As String
    Public Property SubCode As String
    Public Property SubdivID As Integer
    ''' <summary>
    ''' The nvarchar sizes record target column limits; these properties do not trim or check
    ''' length, so longer values pass through.
    ''' </summary>
    Public Property Block As String 'nvarchar(15)
    Public Property Lot As String 'nvarchar(15)
    Public Property Twp As String 'nvarchar(15)
    Public Property Rge As String 'nvarchar(15)
    Public Property Sec As String 'nvarchar(15)
    Public Property Legal As String  'nvarchar(50)
    Public Property Notes As String 'nvarchar(50)
    Public Property Custom1 As String 'nvarchar(50)
    Public Property Custom2 As String 'nvarchar(50)
    Public Property Custom3 As String 'nvarchar(50)
    Public Property Sort As Integer
    Public Property SurveyName As String   'nvarchar(50)
End Class
