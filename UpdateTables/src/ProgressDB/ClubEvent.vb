Imports SubSonic
Imports System.Xml.Serialization

Namespace ProgressDB
	''' <summary>
	''' This is an ActiveRecord class which wraps the ClubEvents table, which takes the rows of the
	''' old Events table.
	''' </summary>
	<Serializable()> Public Class ClubEvent
		Inherits ActiveRecord(Of ClubEvent)
#Region ".ctors"

		''' <summary>
		''' Builds a new unsaved row: the schema first, then the defaults. MarkNew makes the next
		''' Save insert rather than update.
		''' </summary>
		Public Sub New()
			' SetSQLProps must run before SetDefaults, because SetDefaults walks the shared
			' schema's columns and would find no schema on the first construction. No column here
			' sets DefaultSetting, so SetDefaults leaves every value unassigned.
			SetSQLProps()
			SetDefaults()
			' With IsNew True, Save builds an INSERT from the assigned columns only, leaving out
			' id. It then stores the new id from LastInsertedId and marks the record old.
			MarkNew()
		End Sub

		''' <summary>
		''' Shared, so the Schema property can build the schema without an instance. ActiveRecord's
		''' SchemaOf instead constructs a ClubEvent, which reaches this same call.
		''' </summary>
		Protected Shared Sub SetSQLProps()
			GetTableSchema()
		End Sub

#End Region

#Region "Schema Accessor"
		''' <summary>
		''' Reading this builds and registers the schema if no ClubEvent has been constructed yet.
		''' The schema is kept per record class, so another class's schema does not count here.
		''' </summary>
		Public Shared ReadOnly Property Schema() As TableSchema.Table
			Get
				If BaseSchema Is Nothing Then
					SetSQLProps()
				End If
				Return BaseSchema
			End Get
		End Property

		Private Shared Sub GetTableSchema()
			' Runs once. Later calls find the schema initialized and reuse it.
			If Not IsSchemaInitialized Then
				'Schema declaration
				Dim schemaTable As New TableSchema.Table("ClubEvents", TableType.Table, DataService.GetInstance("ProgressDB"))
				schemaTable.Columns = New TableSchema.TableColumnCollection()
				' The schema name becomes part of every statement's table name, as
				' `dbo`.`ClubEvents`, with each part quoted in backticks.
				schemaTable.SchemaName = "dbo"
				'columns
				Dim colvarId As New TableSchema.TableColumn(schemaTable)
				colvarId.ColumnName = "id"
				colvarId.DataType = DbType.Int32
				colvarId.MaxLength = 0
				' id is the only auto-increment column, so it is the column that Save looks for as
				' the identity. Inserts omit it, and its generated value is read back into the
				' record.
				colvarId.AutoIncrement = True
				colvarId.IsNullable = False
				' id is the only key column. FetchByID, Delete and Destroy therefore match on id,
				' and an UPDATE sets the other assigned columns WHERE id equals the record's
				' value.
				colvarId.IsPrimaryKey = True
				colvarId.IsForeignKey = False
				colvarId.IsReadOnly = False

				schemaTable.Columns.Add(colvarId)

				Dim colvarStarttime As New TableSchema.TableColumn(schemaTable)
				colvarStarttime.ColumnName = "starttime"
				colvarStarttime.DataType = DbType.DateTime
				colvarStarttime.MaxLength = 0
				colvarStarttime.AutoIncrement = False
				colvarStarttime.IsNullable = False
				colvarStarttime.IsPrimaryKey = False
				colvarStarttime.IsForeignKey = False
				colvarStarttime.IsReadOnly = False

				schemaTable.Columns.Add(colvarStarttime)

				Dim colvarEndtime As New TableSchema.TableColumn(schemaTable)
				colvarEndtime.ColumnName = "endtime"
				colvarEndtime.DataType = DbType.DateTime
				colvarEndtime.MaxLength = 0
				colvarEndtime.AutoIncrement = False
				colvarEndtime.IsNullable = False
				colvarEndtime.IsPrimaryKey = False
				colvarEndtime.IsForeignKey = False
				colvarEndtime.IsReadOnly = False

				schemaTable.Columns.Add(colvarEndtime)

				Dim colvarTitle As New TableSchema.TableColumn(schemaTable)
				colvarTitle.ColumnName = "title"
				colvarTitle.DataType = DbType.String
				colvarTitle.MaxLength = 500
				colvarTitle.AutoIncrement = False
				colvarTitle.IsNullable = False
				colvarTitle.IsPrimaryKey = False
				colvarTitle.IsForeignKey = False
				colvarTitle.IsReadOnly = False

				schemaTable.Columns.Add(colvarTitle)

				Dim colvarDescription As New TableSchema.TableColumn(schemaTable)
				colvarDescription.ColumnName = "description"
				colvarDescription.DataType = DbType.String
				colvarDescription.MaxLength = -1
				colvarDescription.AutoIncrement = False
				colvarDescription.IsNullable = False
				colvarDescription.IsPrimaryKey = False
				colvarDescription.IsForeignKey = False
				colvarDescription.IsReadOnly = False

				schemaTable.Columns.Add(colvarDescription)

				Dim colvarStaticURL As New TableSchema.TableColumn(schemaTable)
				colvarStaticURL.ColumnName = "staticURL"
				colvarStaticURL.DataType = DbType.String
				colvarStaticURL.MaxLength = 500
				colvarStaticURL.AutoIncrement = False
				colvarStaticURL.IsNullable = False
				colvarStaticURL.IsPrimaryKey = False
				colvarStaticURL.IsForeignKey = False
				colvarStaticURL.IsReadOnly = False

				schemaTable.Columns.Add(colvarStaticURL)

				Dim colvarPhoto As New TableSchema.TableColumn(schemaTable)
				colvarPhoto.ColumnName = "photo"
				colvarPhoto.DataType = DbType.Int32
				colvarPhoto.MaxLength = 0
				colvarPhoto.AutoIncrement = False
				colvarPhoto.IsNullable = False
				colvarPhoto.IsPrimaryKey = False
				colvarPhoto.IsForeignKey = False
				colvarPhoto.IsReadOnly = False

				schemaTable.Columns.Add(colvarPhoto)

				Dim colvarAlbum As New TableSchema.TableColumn(schemaTable)
				colvarAlbum.ColumnName = "album"
				colvarAlbum.DataType = DbType.Int32
				colvarAlbum.MaxLength = 0
				colvarAlbum.AutoIncrement = False
				colvarAlbum.IsNullable = False
				colvarAlbum.IsPrimaryKey = False
				colvarAlbum.IsForeignKey = False
				colvarAlbum.IsReadOnly = False

				schemaTable.Columns.Add(colvarAlbum)

				Dim colvarRsvp As New TableSchema.TableColumn(schemaTable)
				colvarRsvp.ColumnName = "rsvp"
				colvarRsvp.DataType = DbType.Boolean
				colvarRsvp.MaxLength = 0
				colvarRsvp.AutoIncrement = False
				colvarRsvp.IsNullable = False
				colvarRsvp.IsPrimaryKey = False
				colvarRsvp.IsForeignKey = False
				colvarRsvp.IsReadOnly = False

				schemaTable.Columns.Add(colvarRsvp)

				Dim colvarTotalAttendance As New TableSchema.TableColumn(schemaTable)
				colvarTotalAttendance.ColumnName = "TotalAttendance"
				colvarTotalAttendance.DataType = DbType.Int32
				colvarTotalAttendance.MaxLength = 0
				colvarTotalAttendance.AutoIncrement = False
				colvarTotalAttendance.IsNullable = False
				colvarTotalAttendance.IsPrimaryKey = False
				colvarTotalAttendance.IsForeignKey = False
				colvarTotalAttendance.IsReadOnly = False

				schemaTable.Columns.Add(colvarTotalAttendance)

				Dim colvarCurrentAttendance As New TableSchema.TableColumn(schemaTable)
				colvarCurrentAttendance.ColumnName = "CurrentAttendance"
				colvarCurrentAttendance.DataType = DbType.Int32
				colvarCurrentAttendance.MaxLength = 0
				colvarCurrentAttendance.AutoIncrement = False
				colvarCurrentAttendance.IsNullable = False
				colvarCurrentAttendance.IsPrimaryKey = False
				colvarCurrentAttendance.IsForeignKey = False
				colvarCurrentAttendance.IsReadOnly = False

				schemaTable.Columns.Add(colvarCurrentAttendance)

				Dim colvarLocationName As New TableSchema.TableColumn(schemaTable)
				colvarLocationName.ColumnName = "locationname"
				colvarLocationName.DataType = DbType.String
				colvarLocationName.MaxLength = 500
				colvarLocationName.AutoIncrement = False
				colvarLocationName.IsNullable = False
				colvarLocationName.IsPrimaryKey = False
				colvarLocationName.IsForeignKey = False
				colvarLocationName.IsReadOnly = False

				schemaTable.Columns.Add(colvarLocationName)

				Dim colvarLocationDirections As New TableSchema.TableColumn(schemaTable)
				colvarLocationDirections.ColumnName = "locationdirections"
				colvarLocationDirections.DataType = DbType.String
				colvarLocationDirections.MaxLength = -1
				colvarLocationDirections.AutoIncrement = False
				colvarLocationDirections.IsNullable = False
				colvarLocationDirections.IsPrimaryKey = False
				colvarLocationDirections.IsForeignKey = False
				colvarLocationDirections.IsReadOnly = False

				schemaTable.Columns.Add(colvarLocationDirections)
				' From here on, IsSchemaInitialized is True, so later calls skip the build. The
				' schema is published only after every column has been added.
				BaseSchema = schemaTable
				'add this schema to the provider
				'so we can query it later
				DataService.Providers("ProgressDB").AddSchema("ClubEvents", schemaTable)
			End If
		End Sub
#End Region

#Region "Props"
		''' <summary>
		''' An unassigned column reads as its type's default rather than raising an error, so
		''' Starttime on a fresh record returns DateTime.MinValue.
		''' </summary>
		<XmlAttribute("Starttime")> _
		Public Property Starttime As DateTime
			Get
				' Column lookups ignore case, so "starttime" matches the schema entry and the
				' reader's column name whatever case they use.
				Return GetColumnValue(Of DateTime)("starttime")
			End Get
			Set(ByVal value As DateTime)
				' Only columns that were set, or loaded from a row, go into Save's statement. On a
				' new record, a column left unset is simply absent from the INSERT.
				SetColumnValue("starttime", value)
			End Set
		End Property
		<XmlAttribute("Endtime")> _
		Public Property Endtime As DateTime
			Get
				Return GetColumnValue(Of DateTime)("endtime")
			End Get
			Set(ByVal value As DateTime)
				SetColumnValue("endtime", value)
			End Set
		End Property
		<XmlAttribute("Title")> _
		Public Property Title As String
			Get
				Return GetColumnValue(Of String)("title")
			End Get
			Set(ByVal value As String)
				SetColumnValue("title", value)
			End Set
		End Property
		<XmlAttribute("Description")> _
		Public Property Description As String
			Get
				Return GetColumnValue(Of String)("description")
			End Get
			Set(ByVal value As String)
				SetColumnValue("description", value)
			End Set
		End Property
		''' <summary>
		''' The XML name StaticURL and the column staticURL differ only in case. That is harmless,
		''' because both the value store and the schema lookup ignore case.
		''' </summary>
		<XmlAttribute("StaticURL")> _
		Public Property StaticURL As String
			Get
				Return GetColumnValue(Of String)("staticURL")
			End Get
			Set(ByVal value As String)
				SetColumnValue("staticURL", value)
			End Set
		End Property
		''' <summary>
		''' photo and album are plain Int32 columns marked IsForeignKey False, so nothing is loaded
		''' or checked through them.
		''' </summary>
		<XmlAttribute("Photo")> _
		Public Property Photo As Integer
			Get
				Return GetColumnValue(Of Integer)("photo")
			End Get
			Set(ByVal value As Integer)
				SetColumnValue("photo", value)
			End Set
		End Property
		<XmlAttribute("Album")> _
		Public Property Album As Integer
			Get
				Return GetColumnValue(Of Integer)("album")
			End Get
			Set(ByVal value As Integer)
				SetColumnValue("album", value)
			End Set
		End Property
		<XmlAttribute("Rsvp")> _
		Public Property Rsvp As Boolean
			Get
				' A stored value of another type is converted with Convert.ChangeType, so a
				' numeric 1 reads as True and 0 as False.
				Return GetColumnValue(Of Boolean)("rsvp")
			End Get
			Set(ByVal value As Boolean)
				SetColumnValue("rsvp", value)
			End Set
		End Property
		''' <summary>
		''' TotalAttendance and CurrentAttendance are independent columns. Nothing in this class
		''' keeps one at or below the other.
		''' </summary>
		<XmlAttribute("TotalAttendance")> _
		Public Property TotalAttendance As Integer
			Get
				Return GetColumnValue(Of Integer)("TotalAttendance")
			End Get
			Set(ByVal value As Integer)
				SetColumnValue("TotalAttendance", value)
			End Set
		End Property
		<XmlAttribute("CurrentAttendance")> _
		Public Property CurrentAttendance As Integer
			Get
				Return GetColumnValue(Of Integer)("CurrentAttendance")
			End Get
			Set(ByVal value As Integer)
				SetColumnValue("CurrentAttendance", value)
			End Set
		End Property
		''' <summary>
		''' A record loaded from a row holds every schema column. Changing only LocationName and
		''' saving therefore still writes every loaded non-key column back.
		''' </summary>
		<XmlAttribute("LocationName")> _
		Public Property LocationName As String
			Get
				Return GetColumnValue(Of String)("locationname")
			End Get
			Set(ByVal value As String)
				SetColumnValue("locationname", value)
			End Set
		End Property
		<XmlAttribute("LocationDirections")> _
		Public Property LocationDirections As String
			Get
				Return GetColumnValue(Of String)("locationdirections")
			End Get
			Set(ByVal value As String)
				' SetColumnValue stores the value as given. Save converts it to the column's type
				' when it builds the parameters, and sends Nothing as NULL.
				SetColumnValue("locationdirections", value)
			End Set
		End Property
#End Region
	End Class
End Namespace
