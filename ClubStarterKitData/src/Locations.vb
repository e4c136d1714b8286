' Maps the dbo Locations table to a SubSonic ActiveRecord type and an ActiveList collection. The
' first constructor call or Schema read builds the column schema once, stores it in BaseSchema and
' registers it with the ClubStarterKitData provider. Typed properties read and write column values
' by name. The shared Insert and Update helpers fill a new record and save it under the current
' user's name. The Columns structure lists the same column names for building queries.
Option Explicit On 
Option Strict On

Imports System
Imports System.Xml.Serialization
Imports SubSonic
Imports SubSonic.Utilities
''' <summary>
''' Collection of Locations rows; loading and filtering come from the SubSonic ActiveList base.
''' </summary>
<Serializable()> _
Public Class LocationsCollection
    Inherits ActiveList(Of Locations, LocationsCollection)
End Class

<Serializable()> _
Public Class Locations
    Inherits ActiveRecord(Of Locations)
#Region "Schema Accessor"
    ''' <summary>
    ''' Every constructor and the Schema property call this. The schema work inside it runs only
    ''' until the schema has been initialized.
    ''' </summary>
    Protected Shared Sub SetSQLProps()
        GetTableSchema()
    End Sub

    Public Shared ReadOnly Property Schema() As TableSchema.Table
        Get
            ' Builds the schema lazily on first access, so callers such as CreateQuery can use
            ' Schema before any record has been created.
            If BaseSchema Is Nothing Then
                SetSQLProps()
            End If
            Return BaseSchema
        End Get
    End Property

    Private Shared Sub GetTableSchema()
        ' This guard makes the build happen once; later calls keep the table that is already
        ' registered.
        If Not IsSchemaInitialized Then
            'Schema declaration
            Dim tbl As TableSchema.Table = New TableSchema.Table("Locations", TableType.Table, DataService.GetInstance("ClubStarterKitData"))
            tbl.Columns = New TableSchema.TableColumnCollection()
            tbl.SchemaName = "dbo"
            'columns

            Dim colvarId As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarId.ColumnName = "id"
            colvarId.DataType = DbType.Int32
            colvarId.MaxLength = 0
            ' Id is an auto-increment primary key, so inserts leave it unset and the database
            ' assigns it; Insert below never sets it.
            colvarId.AutoIncrement = True
            colvarId.IsNullable = False
            colvarId.IsPrimaryKey = True
            colvarId.IsForeignKey = False
            colvarId.IsReadOnly = False
            tbl.Columns.Add(colvarId)

            Dim colvarTitle As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarTitle.ColumnName = "title"
            colvarTitle.DataType = DbType.String
            ' These limits describe the columns to SubSonic. Title is required and allows up to
            ' 500 characters, while description, linkURL, directions and address may be null.
            colvarTitle.MaxLength = 500
            colvarTitle.AutoIncrement = False
            colvarTitle.IsNullable = False
            colvarTitle.IsPrimaryKey = False
            colvarTitle.IsForeignKey = False
            colvarTitle.IsReadOnly = False
            tbl.Columns.Add(colvarTitle)

            Dim colvarDescription As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarDescription.ColumnName = "description"
            colvarDescription.DataType = DbType.String
            colvarDescription.MaxLength = 800
            colvarDescription.AutoIncrement = False
            colvarDescription.IsNullable = True
            colvarDescription.IsPrimaryKey = False
            colvarDescription.IsForeignKey = False
            colvarDescription.IsReadOnly = False
            tbl.Columns.Add(colvarDescription)

            Dim colvarLinkURL As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarLinkURL.ColumnName = "linkURL"
            colvarLinkURL.DataType = DbType.String
            colvarLinkURL.MaxLength = 500
            colvarLinkURL.AutoIncrement = False
            colvarLinkURL.IsNullable = True
            colvarLinkURL.IsPrimaryKey = False
            colvarLinkURL.IsForeignKey = False
            colvarLinkURL.IsReadOnly = False
            tbl.Columns.Add(colvarLinkURL)

            Dim colvarPhoto As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarPhoto.ColumnName = "photo"
            ' Photo is a non-nullable integer, so its property is a plain Integer and each insert
            ' supplies a value for it.
            colvarPhoto.DataType = DbType.Int32
            colvarPhoto.MaxLength = 0
            colvarPhoto.AutoIncrement = False
            colvarPhoto.IsNullable = False
            colvarPhoto.IsPrimaryKey = False
            colvarPhoto.IsForeignKey = False
            colvarPhoto.IsReadOnly = False
            tbl.Columns.Add(colvarPhoto)

            Dim colvarDirections As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarDirections.ColumnName = "directions"
            colvarDirections.DataType = DbType.String
            colvarDirections.MaxLength = 800
            colvarDirections.AutoIncrement = False
            colvarDirections.IsNullable = True
            colvarDirections.IsPrimaryKey = False
            colvarDirections.IsForeignKey = False
            colvarDirections.IsReadOnly = False
            tbl.Columns.Add(colvarDirections)

            Dim colvarAddress As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarAddress.ColumnName = "address"
            colvarAddress.DataType = DbType.String
            colvarAddress.MaxLength = 300
            colvarAddress.AutoIncrement = False
            colvarAddress.IsNullable = True
            colvarAddress.IsPrimaryKey = False
            colvarAddress.IsForeignKey = False
            colvarAddress.IsReadOnly = False
            tbl.Columns.Add(colvarAddress)

            ' Publishes the finished table as this type's schema and registers it under the
            ' Locations name, so queries against that name can resolve the column definitions.
            BaseSchema = tbl
            ' add this schema to the provider
            ' so we can query it later
            DataService.Providers("ClubStarterKitData").AddSchema("Locations", tbl)
        End If
    End Sub
#End Region

#Region "Querying"
    Public Shared Function CreateQuery() As Query
        ' Reading Schema here triggers schema setup first if it has not happened yet.
        Return New Query(Schema)
    End Function
#End Region

#Region ".ctors"
    ''' <summary>
    ''' Creates a new record with default values, marked new so that Save inserts it.
    ''' </summary>
    Public Sub New()
        SetSQLProps()
        InitSetDefaults()
        MarkNew()
    End Sub

    Public Sub New(ByVal useDatabaseDefaults As Boolean)
        SetSQLProps()
        ' Database defaults are applied only when requested. Otherwise no defaults are set at all,
        ' unlike in the parameterless constructor.
        If useDatabaseDefaults Then
            ForceDefaults()
        End If
        MarkNew()
    End Sub

    Public Sub New(ByVal keyID As Object)
        SetSQLProps()
        InitSetDefaults()
        ' Loads the row whose primary key id equals keyID into this instance.
        LoadByKey(keyID)
    End Sub

    Public Sub New(ByVal columnName As String, ByVal columnValue As Object)
        SetSQLProps()
        InitSetDefaults()
        ' Loads a row matching the given column name and value.
        LoadByParam(columnName, columnValue)
    End Sub


    Private Sub InitSetDefaults()
        SetDefaults()
    End Sub
#End Region

#Region "Props"
    <XmlAttribute("Id")> _
    Public Property Id() As Integer
        Get
            ' Values are read from and written to the record's column store by name, so each name
            ' must match a column added in GetTableSchema.
            Return GetColumnValue(Of Integer)("id")
        End Get
        Set(ByVal value As Integer)
            SetColumnValue("id", value)
        End Set
    End Property

    <XmlAttribute("Title")> _
    Public Property Title() As String
        Get
            Return GetColumnValue(Of String)("title")
        End Get
        Set(ByVal value As String)
            SetColumnValue("title", value)
        End Set
    End Property

    <XmlAttribute("Description")> _
    Public Property Description() As String
        Get
            Return GetColumnValue(Of String)("description")
        End Get
        Set(ByVal value As String)
            SetColumnValue("description", value)
        End Set
    End Property

    <XmlAttribute("LinkURL")> _
    Public Property LinkURL() As String
        Get
            Return GetColumnValue(Of String)("linkURL")
        End Get
        Set(ByVal value As String)
            SetColumnValue("linkURL", value)
        End Set
    End Property

    <XmlAttribute("Photo")> _
    Public Property Photo() As Integer
        Get
            Return GetColumnValue(Of Integer)("photo")
        End Get
        Set(ByVal value As Integer)
            SetColumnValue("photo", value)
        End Set
    End Property

    <XmlAttribute("Directions")> _
    Public Property Directions() As String
        Get
            Return GetColumnValue(Of String)("directions")
        End Get
        Set(ByVal value As String)
            SetColumnValue("directions", value)
        End Set
    End Property

    <XmlAttribute("Address")> _
    Public Property Address() As String
        Get
            Return GetColumnValue(Of String)("address")
        End Get
        Set(ByVal value As String)
            SetColumnValue("address", value)
        End Set
    End Property

#End Region

    Public Shared Sub Insert(ByVal varTitle As String, ByVal varDescription As String, ByVal varLinkURL As String, ByVal varPhoto As Integer, ByVal varDirections As String, ByVal varAddress As String)
        Dim item As New Locations()
        item.Title = varTitle
        item.Description = varDescription
        item.LinkURL = varLinkURL
        item.Photo = varPhoto
        item.Directions = varDirections
        item.Address = varAddress
        ' Save receives the web user's name during a request, or the current thread principal's
        ' name when no HttpContext exists.
        If System.Web.HttpContext.Current IsNot Nothing Then
            item.Save(System.Web.HttpContext.Current.User.Identity.Name)
        Else
            item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
        End If
    End Sub

    Public Shared Sub Update(ByVal varId As Integer, ByVal varTitle As String, ByVal varDescription As String, ByVal varLinkURL As String, ByVal varPhoto As Integer, ByVal varDirections As String, ByVal varAddress As String)
        Dim item As New Locations()
        ' The caller supplies the existing key and a value for every column; the row is not read
        ' first.
        item.Id = varId
        item.Title = varTitle
        item.Description = varDescription
        item.LinkURL = varLinkURL
        item.Photo = varPhoto
        item.Directions = varDirections
        item.Address = varAddress
        ' Clearing IsNew makes Save issue an update keyed on Id rather than an insert.
        item.IsNew = False
        If System.Web.HttpContext.Current IsNot Nothing Then
            item.Save(System.Web.HttpContext.Current.User.Identity.Name)
        Else
            item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
        End If
    End Sub

#Region "Columns Struct"
    Public Structure Columns
        Public Shared Id As String = "id"
        Public Shared Title As String = "title"
        Public Shared Description As String = "description"
        Public Shared LinkURL As String = "linkURL"
        Public Shared Photo As String = "photo"
        Public Shared Directions As String = "directions"
        Public Shared Address As String = "address"
        ''' <summary>
        ''' A Visual Basic structure must declare at least one instance member, and this field
        ''' provides it; the shared fields carry the column names.
        ''' </summary>
        Dim x As Integer
    End Structure
#End Region
End Class
