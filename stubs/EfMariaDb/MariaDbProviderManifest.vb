' Stand-in: a small Entity Framework 6 provider over MySqlConnector so the product's EF model (written for SQL Server) runs on MariaDB. Not the product's code.
' The store types of ProviderManifest.xml (SQL Server names, as the SSDL writes them) and their EDM types.
Public Class MariaDbProviderManifest
    Inherits DbXmlEnabledProviderManifest

    Public Sub New()
        MyBase.New(Xml.XmlReader.Create(GetType(MariaDbProviderManifest).Assembly.GetManifestResourceStream("EfMariaDb.ProviderManifest.xml")))
    End Sub

    Protected Overrides Function GetDbInformation(informationType As String) As Xml.XmlReader
        ' SqlProviderManifest answers with its store schema definition and mapping, while here
        ' every request throws.
        Throw New NotSupportedException(informationType)
    End Function

    ' Facets the SSDL leaves out (e.g. on procedure parameters) have no value: no length, no precision.
    Public Overrides Function GetEdmType(storeType As TypeUsage) As TypeUsage
        Dim edm = StoreTypeNameToEdmPrimitiveType(storeType.EdmType.Name.ToLowerInvariant())
        Dim maxLength = Facet(storeType, "MaxLength"), precision = Facet(storeType, "Precision"), scale = Facet(storeType, "Scale")
        Select Case edm.PrimitiveTypeKind
            Case PrimitiveTypeKind.String
                Dim unicode = CBool(Facet(storeType, "Unicode")), fixedLength = CBool(Facet(storeType, "FixedLength"))
                If TypeOf maxLength Is Integer Then Return TypeUsage.CreateStringTypeUsage(edm, unicode, fixedLength, CInt(maxLength))
                Return TypeUsage.CreateStringTypeUsage(edm, unicode, fixedLength)
            Case PrimitiveTypeKind.Binary
                Dim fixedLength = CBool(Facet(storeType, "FixedLength"))
                If TypeOf maxLength Is Integer Then Return TypeUsage.CreateBinaryTypeUsage(edm, fixedLength, CInt(maxLength))
                Return TypeUsage.CreateBinaryTypeUsage(edm, fixedLength)
            Case PrimitiveTypeKind.Decimal
                If TypeOf precision Is Byte AndAlso TypeOf scale Is Byte Then Return TypeUsage.CreateDecimalTypeUsage(edm, CByte(precision), CByte(scale))
                Return TypeUsage.CreateDecimalTypeUsage(edm)
        End Select
        Return TypeUsage.CreateDefaultTypeUsage(edm)
    End Function

    Public Overrides Function GetStoreType(edmType As TypeUsage) As TypeUsage
        Dim maxLength = Facet(edmType, "MaxLength"), precision = Facet(edmType, "Precision"), scale = Facet(edmType, "Scale")
        Select Case DirectCast(edmType.EdmType, PrimitiveType).PrimitiveTypeKind
            Case PrimitiveTypeKind.String
                ' Every string becomes nvarchar, Unicode and variable length, whatever its facets,
                ' where SqlProviderManifest picks varchar, char or nchar for non-Unicode or
                ' fixed-length strings.
                If TypeOf maxLength Is Integer AndAlso CInt(maxLength) <= 4000 Then Return TypeUsage.CreateStringTypeUsage(StoreType("nvarchar"), True, False, CInt(maxLength))
                Return TypeUsage.CreateStringTypeUsage(StoreType("nvarchar(max)"), True, False)
            Case PrimitiveTypeKind.Binary
                If TypeOf maxLength Is Integer AndAlso CInt(maxLength) <= 8000 Then Return TypeUsage.CreateBinaryTypeUsage(StoreType("varbinary"), False, CInt(maxLength))
                Return TypeUsage.CreateBinaryTypeUsage(StoreType("varbinary(max)"), False)
            Case PrimitiveTypeKind.Decimal
                Return TypeUsage.CreateDecimalTypeUsage(StoreType("decimal"), If(TypeOf precision Is Byte, CByte(precision), CByte(18)), If(TypeOf scale Is Byte, CByte(scale), CByte(0)))
            Case PrimitiveTypeKind.Int32 : Return TypeUsage.CreateDefaultTypeUsage(StoreType("int"))
            Case PrimitiveTypeKind.Int16 : Return TypeUsage.CreateDefaultTypeUsage(StoreType("smallint"))
            Case PrimitiveTypeKind.Int64 : Return TypeUsage.CreateDefaultTypeUsage(StoreType("bigint"))
            Case PrimitiveTypeKind.Byte : Return TypeUsage.CreateDefaultTypeUsage(StoreType("tinyint"))
            Case PrimitiveTypeKind.Boolean : Return TypeUsage.CreateDefaultTypeUsage(StoreType("bit"))
            Case PrimitiveTypeKind.Double : Return TypeUsage.CreateDefaultTypeUsage(StoreType("float"))
            Case PrimitiveTypeKind.Single : Return TypeUsage.CreateDefaultTypeUsage(StoreType("real"))
            Case PrimitiveTypeKind.DateTime : Return TypeUsage.CreateDefaultTypeUsage(StoreType("datetime"))
        End Select
        ' Guid, Time and DateTimeOffset, among others, reach this throw, where SqlProviderManifest
        ' gives uniqueidentifier, time and datetimeoffset.
        Throw New NotSupportedException("MariaDB stand-in: no store type for " & edmType.EdmType.Name)
    End Function

    Private Function StoreType(name As String) As PrimitiveType
        Return StoreTypeNameToStorePrimitiveType(name)
    End Function

    Private Shared Function Facet(type As TypeUsage, name As String) As Object
        Return If(type.Facets.Contains(name), type.Facets(name).Value, Nothing)
    End Function
End Class
