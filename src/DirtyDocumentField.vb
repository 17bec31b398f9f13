Public Class DirtyDocumentField

    Public Property FieldName() As String
    Public Property DataType() As ConvertedDataType
    Public Property Values() As New List(Of String)
    Public Property SingleValue() As String

#Region "Methods"

    ''' <summary>
    ''' Maps a one-letter type code. Unknown codes and Nothing fall back to String. The result is
    ''' returned and DataType is not set.
    ''' </summary>
    Public Function ConvertDataType(ByVal dataType As String) As ConvertedDataType
        Select Case dataType
            Case "s"
                Return ConvertedDataType.String
            Case "n"
                Return ConvertedDataType.Numeric
            Case "d"
                Return ConvertedDataType.Date
            Case "x"
                Return ConvertedDataType.Null
            Case Else
                Return ConvertedDataType.String
        End Select
    End Function

#End Region


End Class
