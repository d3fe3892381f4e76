''' <summary>
''' Names a data source's table and its key, text and sort columns.
''' </summary>
Public Interface IRule
    Property TableName() As String
    Property TextColumn() As String
    Property SortByColumn() As String
    Property PrimaryKeyColumn() As String
End Interface
