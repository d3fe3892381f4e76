' Two serializable rule classes store the names of a table and its columns as plain strings, each
' with a default, and mark them bindable under a "Custom Binding" category. ForeignRule carries
' the four IRule names plus a parent ID column and a foreign key column, while PrimaryRule carries
' only the IRule names. Both use RuleConverter, which lets a property grid expand a rule into its
' settings and shows the collapsed rule as its table name. RuleCollectionConverter instead shows
' the fixed text "Treeview Rule" for any IRule.
Imports System.ComponentModel

Namespace Rules
#Region " Custom Rules and Rule Collections "

''' <summary>
''' The TypeConverter attribute makes a property grid show this rule collapsed as its TableName and
''' expandable to its six column settings, and Serializable marks instances for runtime
''' serialization.
''' </summary>
<TypeConverter(GetType(RuleConverter)), Serializable()> _
Public Class ForeignRule
    Implements IRule

    ''' <summary>
    ''' These defaults apply until a setter runs, and the setters below store any value, null
    ''' included, without checks.
    ''' </summary>
    Private _TableName As String = "PrimaryTable"
    Private _PrimaryKeyColumn As String = "PrimaryID"
    Private _SortbyColumn As String = "Sequence"
    Private _TextColumn As String = "Name"
    ''' <summary>
    ''' Only ForeignRule has these two column names, and they are not part of IRule, so code holding
    ''' only an IRule reference cannot reach them.
    ''' </summary>
    Private _ParentIDColumn As String = "ParentID"
    Private _ForeignKeyColumn As String = "ForeignID"


    <Bindable(True), Category("Custom Binding"), Description("Used to determine the primary key column")> _
    Public Property PrimaryKeyColumn() As String Implements IRule.PrimaryKeyColumn
        Get
            Return _PrimaryKeyColumn
        End Get
        Set(ByVal Value As String)
            _PrimaryKeyColumn = Value
        End Set
    End Property

    <Bindable(True), Category("Custom Binding"), Description("Determines the sort order from a series of data rows.")> _
    Public Property SortByColumn() As String Implements IRule.SortByColumn
        Get
            Return _SortbyColumn
        End Get
        Set(ByVal Value As String)
            _SortbyColumn = Value
        End Set
    End Property

    <Bindable(True), Category("Custom Binding"), Description("Determines the data source")> _
    Public Property TableName() As String Implements IRule.TableName
        Get
            Return _TableName
        End Get
        Set(ByVal Value As String)
            _TableName = Value
        End Set
    End Property

    <Bindable(True), Category("Custom Binding"), Description("Determines the text to display from the table")> _
    Public Property TextColumn() As String Implements IRule.TextColumn
        Get
            Return _TextColumn
        End Get
        Set(ByVal Value As String)
            _TextColumn = Value
        End Set
    End Property

    <Bindable(True), Category("Custom Binding"), Description("Used to establish a 'grandchild' relationship in a foreign table")> _
    Public Property ParentIDColumn() As String
        Get
            Return _ParentIDColumn
        End Get
        Set(ByVal Value As String)
            _ParentIDColumn = Value
        End Set
    End Property

    <Bindable(True), Category("Custom Binding"), Description("Used to determine the foreign key column")> _
    Public Property ForeignKeyColumn() As String
        Get
            Return _ForeignKeyColumn
        End Get
        Set(ByVal Value As String)
            _ForeignKeyColumn = Value
        End Set
    End Property
End Class

<TypeConverter(GetType(RuleConverter)), Serializable()> _
Public Class PrimaryRule
    Implements IRule

    ''' <summary>
    ''' These are the same defaults as in ForeignRule, so both rule kinds start out naming the same
    ''' table and columns.
    ''' </summary>
    Private _TableName As String = "PrimaryTable"
    Private _PrimaryKeyColumn As String = "PrimaryID"
    Private _SortbyColumn As String = "Sequence"
    Private _TextColumn As String = "Name"


    <Bindable(True), Category("Custom Binding"), Description("Used to determine the primary key column")> _
    Public Property PrimaryKeyColumn() As String Implements IRule.PrimaryKeyColumn
        Get
            Return _PrimaryKeyColumn
        End Get
        Set(ByVal Value As String)
            _PrimaryKeyColumn = Value
        End Set
    End Property

    <Bindable(True), Category("Custom Binding"), Description("Determines the sort order from a series of data rows.")> _
    Public Property SortByColumn() As String Implements IRule.SortByColumn
        Get
            Return _SortbyColumn
        End Get
        Set(ByVal Value As String)
            _SortbyColumn = Value
        End Set
    End Property

    <Bindable(True), Category("Custom Binding"), Description("Determines the data source")> _
    Public Property TableName() As String Implements IRule.TableName
        Get
            Return _TableName
        End Get
        Set(ByVal Value As String)
            _TableName = Value
        End Set
    End Property

    <Bindable(True), Category("Custom Binding"), Description("Determines the text to display from the table")> _
    Public Property TextColumn() As String Implements IRule.TextColumn
        Get
            Return _TextColumn
        End Get
        Set(ByVal Value As String)
            _TextColumn = Value
        End Set
    End Property
End Class

''' <summary>
''' ExpandableObjectConverter supplies the expand-to-properties behaviour, and this override changes
''' only the string shown for a rule.
''' </summary>
Friend Class RuleConverter
    Inherits ExpandableObjectConverter

    Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destType As System.Type) As Object
        ' Both checks are needed, because other destination types, or values that are not IRule,
        ' fall through to the base conversion.
        If destType Is GetType(System.String) AndAlso TypeOf value Is IRule Then
            Dim rule As IRule = CType(value, IRule)


            ' For example, a rule whose TableName is "Cars" appears as "Cars" in the grid's
            ' collapsed row.
            Return rule.TableName
        End If

        Return MyBase.ConvertTo(context, culture, value, destType)
    End Function
End Class

Friend Class RuleCollectionConverter
    Inherits ExpandableObjectConverter

    Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destType As System.Type) As Object
        ' Unlike RuleConverter, this ignores the rule's contents, so every IRule converts to the
        ' same label.
        If destType Is GetType(System.String) AndAlso TypeOf value Is IRule Then
            Return "Treeview Rule"
        End If

        Return MyBase.ConvertTo(context, culture, value, destType)
    End Function
End Class
#End Region
End Namespace
