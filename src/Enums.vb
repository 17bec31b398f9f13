''' <summary>
''' The kind of value a DirtyFieldData or DirtyDocumentField holds.
''' </summary>
Public Enum ConvertedDataType
    [String]
    Numeric
    [Date]
    Null
End Enum

''' <summary>
''' EventLog.ItemType values; 2 marks an entry about a document.
''' </summary>
Public Enum EventLogItem
    Document = 2
End Enum
