' Stand-in: a small Entity Framework 6 provider over MySqlConnector so the product's EF model (written for SQL Server) runs on MariaDB. Not the product's code.
' A reader over result sets already read into memory (see MariaDbCommand.ExecuteDbDataReader).
Friend Class BufferedDataReader
    Inherits DbDataReader

    Friend Class ResultSet
        Public ReadOnly Names As String(), Types As Type(), Rows As New List(Of Object())

        Public Sub New(fieldCount As Integer)
            ReDim Names(fieldCount - 1), Types(fieldCount - 1)
        End Sub
    End Class

    Private ReadOnly _sets As List(Of ResultSet)
    Private ReadOnly _recordsAffected As Integer
    Private _set As Integer, _row As Integer = -1, _closed As Boolean

    Public Sub New(sets As List(Of ResultSet), recordsAffected As Integer)
        _sets = sets
        _recordsAffected = recordsAffected
    End Sub

    Private ReadOnly Property Current As ResultSet
        Get
            Return _sets(_set)
        End Get
    End Property

    Public Overrides Function Read() As Boolean
        _row += 1
        Return _row < Current.Rows.Count
    End Function

    Public Overrides Function NextResult() As Boolean
        If _set + 1 >= _sets.Count Then Return False
        _set += 1
        _row = -1
        Return True
    End Function

    Public Overrides Sub Close()
        ' Only the flag is set, so Read and the getters still serve the buffered rows after Close,
        ' where SqlDataReader throws InvalidOperationException when read after Close.
        _closed = True
    End Sub

    Public Overrides ReadOnly Property IsClosed As Boolean
        Get
            Return _closed
        End Get
    End Property

    Public Overrides ReadOnly Property RecordsAffected As Integer
        Get
            Return _recordsAffected
        End Get
    End Property

    Public Overrides ReadOnly Property Depth As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overrides ReadOnly Property HasRows As Boolean
        Get
            Return Current.Rows.Count > 0
        End Get
    End Property

    Public Overrides ReadOnly Property FieldCount As Integer
        Get
            Return Current.Names.Length
        End Get
    End Property

    Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
        Get
            Return GetValue(ordinal)
        End Get
    End Property

    Default Public Overrides ReadOnly Property Item(name As String) As Object
        Get
            Return GetValue(GetOrdinal(name))
        End Get
    End Property

    Public Overrides Function GetName(ordinal As Integer) As String
        Return Current.Names(ordinal)
    End Function

    Public Overrides Function GetOrdinal(name As String) As Integer
        ' A name that matches no column gives -1 here, unlike SqlDataReader, which throws
        ' IndexOutOfRangeException.
        Return Array.FindIndex(Current.Names, Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Overrides Function GetFieldType(ordinal As Integer) As Type
        Return Current.Types(ordinal)
    End Function

    Public Overrides Function GetDataTypeName(ordinal As Integer) As String
        ' This gives the CLR type's name, such as "String" or "Int32", where SqlDataReader gives
        ' the server type name, such as "nvarchar" or "int".
        Return Current.Types(ordinal).Name
    End Function

    Public Overrides Function GetValue(ordinal As Integer) As Object
        Return Current.Rows(_row)(ordinal)
    End Function

    Public Overrides Function GetValues(values As Object()) As Integer
        Dim n = Math.Min(values.Length, FieldCount)
        Array.Copy(Current.Rows(_row), values, n)
        Return n
    End Function

    Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
        Return GetValue(ordinal) Is DBNull.Value
    End Function

    Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
        Return DirectCast(GetValue(ordinal), Boolean)
    End Function

    Public Overrides Function GetByte(ordinal As Integer) As Byte
        Return DirectCast(GetValue(ordinal), Byte)
    End Function

    Public Overrides Function GetChar(ordinal As Integer) As Char
        Return DirectCast(GetValue(ordinal), Char)
    End Function

    Public Overrides Function GetDateTime(ordinal As Integer) As Date
        Return DirectCast(GetValue(ordinal), Date)
    End Function

    Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
        Return DirectCast(GetValue(ordinal), Decimal)
    End Function

    Public Overrides Function GetDouble(ordinal As Integer) As Double
        Return DirectCast(GetValue(ordinal), Double)
    End Function

    Public Overrides Function GetFloat(ordinal As Integer) As Single
        Return DirectCast(GetValue(ordinal), Single)
    End Function

    Public Overrides Function GetGuid(ordinal As Integer) As Guid
        Return DirectCast(GetValue(ordinal), Guid)
    End Function

    Public Overrides Function GetInt16(ordinal As Integer) As Short
        Return DirectCast(GetValue(ordinal), Short)
    End Function

    Public Overrides Function GetInt32(ordinal As Integer) As Integer
        Return DirectCast(GetValue(ordinal), Integer)
    End Function

    Public Overrides Function GetInt64(ordinal As Integer) As Long
        Return DirectCast(GetValue(ordinal), Long)
    End Function

    Public Overrides Function GetString(ordinal As Integer) As String
        Return DirectCast(GetValue(ordinal), String)
    End Function

    Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer As Byte(), bufferOffset As Integer, length As Integer) As Long
        ' Column data can't be read in chunks here, by GetBytes or GetChars, where SqlDataReader
        ' copies the requested bytes or chars into the buffer and returns how many it copied.
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer As Char(), bufferOffset As Integer, length As Integer) As Long
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetEnumerator() As IEnumerator
        Return New DbEnumerator(Me)
    End Function
End Class
