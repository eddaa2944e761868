Namespace Data.GeneralTables
''' <summary>
''' The definition of one table for SqlHelper.CreateTable and VerifyTableDefinition: a row a field.
''' </summary>
Public Class DatabaseSchemaDataTable
    Inherits DataTable

    ''' <summary>
    ''' These six column names are the keys that DatabaseSchemaRow reads and writes by string.
    ''' Renaming a column here breaks the matching property at run time, not at compile time.
    ''' </summary>
    Public Sub New()
        Columns.Add("FieldName", GetType(String))
        Columns.Add("SQLTypeName", GetType(String))
        Columns.Add("IsIdentity", GetType(Boolean))
        Columns.Add("AllowNull", GetType(Boolean))
        Columns.Add("DefaultValue", GetType(String))
        Columns.Add("InitializeQuery", GetType(String))
    End Sub

    ''' <summary>
    ''' Together with GetRowType, this makes NewRow and every row of this table a DatabaseSchemaRow,
    ''' so callers can cast a row and use its typed properties.
    ''' </summary>
    Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
        Return New DatabaseSchemaRow(builder)
    End Function

    Protected Overrides Function GetRowType() As Type
        Return GetType(DatabaseSchemaRow)
    End Function
End Class

Public Class DatabaseSchemaRow
    Inherits DataRow

    ''' <summary>
    ''' Rows are built by the table through NewRowFromBuilder, never on their own.
    ''' </summary>
    Friend Sub New(ByVal builder As DataRowBuilder)
        MyBase.New(builder)
    End Sub

    ''' <summary>
    ''' The string getters return String.Empty for a DBNull field, because DBNull.ToString is empty.
    ''' </summary>
    Public Property FieldName As String
        Get
            Return Me("FieldName").ToString()
        End Get
        Set(ByVal value As String)
            Me("FieldName") = value
        End Set
    End Property

    Public Property SQLTypeName As String
        Get
            Return Me("SQLTypeName").ToString()
        End Get
        Set(ByVal value As String)
            Me("SQLTypeName") = value
        End Set
    End Property

    Public Property IsIdentity As Boolean
        Get
            ' A DBNull or never-set flag reads as False, so a new row is neither identity nor
            ' nullable until the flag is set.
            Return Not IsDBNull(Me("IsIdentity")) AndAlso CBool(Me("IsIdentity"))
        End Get
        Set(ByVal value As Boolean)
            Me("IsIdentity") = value
        End Set
    End Property

    Public Property AllowNull As Boolean
        Get
            Return Not IsDBNull(Me("AllowNull")) AndAlso CBool(Me("AllowNull"))
        End Get
        Set(ByVal value As Boolean)
            Me("AllowNull") = value
        End Set
    End Property

    Public Property DefaultValue As String
        Get
            Return Me("DefaultValue").ToString()
        End Get
        Set(ByVal value As String)
            Me("DefaultValue") = value
        End Set
    End Property

    Public Property InitializeQuery As String
        Get
            Return Me("InitializeQuery").ToString()
        End Get
        Set(ByVal value As String)
            Me("InitializeQuery") = value
        End Set
    End Property
End Class
End Namespace
