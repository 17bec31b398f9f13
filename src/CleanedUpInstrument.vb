''' <summary>
''' One instrument type: its name and code, both held as unchecked text.
''' </summary>
Public Class CleanedUpInstrument
    Public Property InstName As String
    Public Property InstCode As String

End Class
