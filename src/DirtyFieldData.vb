''' <summary>
''' One named raw field. Clean reads only SingleValue, never Values.
''' </summary>
Public Class DirtyFieldData
    Public Property FieldName() As String
    Public Property DataType() As ConvertedDataType
    Public Property SingleValue() As String
    Public Property Values() As New List(Of String)
End Class
