' Maps the dbo.MembersForums table of the "ProgressDB" provider onto SubSonic types. MembersForums
' wraps a single row and MembersForumsCollection holds a list of them. The record class describes
' the same ten columns as MemberProfile, keyed by a Guid memberid, but registers them under the
' name MembersForums. Constructors build that shared description once through SetSQLProps and
' GetTableSchema before defaults or loading, and typed properties read and write column values by
' name. The shared Insert and Update fill a fresh record and save it with the current identity
' name.
Imports System.Data.Common
Imports SubSonic
Imports SubSonic.Utilities
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace ProgressDB
	''' <summary>
	''' Strongly-typed collection for the MembersForums class.
	''' </summary>
	<Serializable()> Public Class MembersForumsCollection
		Inherits ActiveList(Of MembersForums, MembersForumsCollection)
		''' <summary>
		''' There is nothing to set up; rows arrive through the loading methods inherited from
		''' ActiveList.
		''' </summary>
		Public Sub New()

		End Sub


	End Class

	''' <summary>
	''' This is an ActiveRecord class which wraps the MembersForums table.
	''' </summary>
	<Serializable()> Public Class MembersForums
		Inherits ActiveRecord(Of MembersForums)
#Region ".ctors and Default Settings"

		''' <summary>
		''' The schema comes first because SetDefaults and the properties rely on the shared column
		''' list. MarkNew marks the object unsaved, so its first Save inserts.
		''' </summary>
		Public Sub New()
			SetSQLProps()
			InitSetDefaults()
			MarkNew()
		End Sub

		''' <summary>
		''' True swaps SetDefaults for ForceDefaults. False skips both, leaving the columns
		''' untouched until they are assigned.
		''' </summary>
		Public Sub New(ByVal useDatabaseDefaults As Boolean)
			SetSQLProps()
			If useDatabaseDefaults = True Then
				ForceDefaults()
			End If
			MarkNew()
		End Sub

		''' <summary>
		''' Fetches the row whose memberid equals keyID. MarkNew is not called here, so LoadByKey
		''' determines whether the record counts as new.
		''' </summary>
		Public Sub New(ByVal keyID As Object)
			SetSQLProps()
			InitSetDefaults()
			LoadByKey(keyID)
		End Sub

		''' <summary>
		''' Looks up by a named column, for example (Columns.Sortdesc, True). When several rows
		''' match, LoadByParam decides which one is used.
		''' </summary>
		Public Sub New(ByVal columnName As String, ByVal columnValue As Object)
			SetSQLProps()
			InitSetDefaults()
			LoadByParam(columnName,columnValue)
		End Sub

		''' <summary>
		''' Called by the three non-Boolean constructors so that defaults land before any loaded
		''' values.
		''' </summary>
		Private Sub InitSetDefaults()
			SetDefaults()
		End Sub

		''' <summary>
		''' This is the one call every constructor and the Schema property make. Calling it again
		''' costs nothing further once IsSchemaInitialized is true.
		''' </summary>
		Protected Shared Sub SetSQLProps()
			GetTableSchema()
		End Sub

#End Region

#Region "Schema and Query Accessor"
		''' <summary>
		''' If no schema exists yet, reading this property builds it, so shared helpers work without
		''' constructing a record.
		''' </summary>
		Public Shared ReadOnly Property Schema() As TableSchema.Table
			Get
				If BaseSchema Is Nothing Then
					SetSQLProps()
				End If
				Return BaseSchema
			End Get
		End Property

		''' <summary>
		''' Describes the table only on the first pass, guarded by IsSchemaInitialized, and adds
		''' columns in the order listed.
		''' </summary>
		Private Shared Sub GetTableSchema()
			If Not IsSchemaInitialized Then
				'Schema declaration
				Dim schemaTable As New TableSchema.Table("MembersForums", TableType.Table, DataService.GetInstance("ProgressDB"))
				schemaTable.Columns = New TableSchema.TableColumnCollection()
				schemaTable.SchemaName = "dbo"
				'columns
				Dim colvarMemberid As New TableSchema.TableColumn(schemaTable)
				colvarMemberid.ColumnName = "memberid"
				colvarMemberid.DataType = DbType.Guid
				colvarMemberid.MaxLength = 0
				colvarMemberid.AutoIncrement = False
				colvarMemberid.IsNullable = False
				' The only key column, with no default and no auto-increment. Callers must provide
				' the Guid, and loads, updates and deletes all match on it.
				colvarMemberid.IsPrimaryKey = True
				colvarMemberid.IsForeignKey = False
				colvarMemberid.IsReadOnly = False

				schemaTable.Columns.Add(colvarMemberid)

				Dim colvarNewmsgthreshold As New TableSchema.TableColumn(schemaTable)
				colvarNewmsgthreshold.ColumnName = "newmsgthreshold"
				colvarNewmsgthreshold.DataType = DbType.DateTime
				colvarNewmsgthreshold.MaxLength = 0
				colvarNewmsgthreshold.AutoIncrement = False
				colvarNewmsgthreshold.IsNullable = False
				colvarNewmsgthreshold.IsPrimaryKey = False
				colvarNewmsgthreshold.IsForeignKey = False
				colvarNewmsgthreshold.IsReadOnly = False
				' The text is stored as the database's default expression with its parentheses,
				' not converted to a DateTime.
				colvarNewmsgthreshold.DefaultSetting = "('20000101')"

				schemaTable.Columns.Add(colvarNewmsgthreshold)

				Dim colvarSignature As New TableSchema.TableColumn(schemaTable)
				colvarSignature.ColumnName = "signature"
				colvarSignature.DataType = DbType.String
				' signature and bio are each capped at 1024 characters and default to an empty
				' string, so neither is null by default.
				colvarSignature.MaxLength = 1024
				colvarSignature.AutoIncrement = False
				colvarSignature.IsNullable = False
				colvarSignature.IsPrimaryKey = False
				colvarSignature.IsForeignKey = False
				colvarSignature.IsReadOnly = False
				colvarSignature.DefaultSetting = "('')"

				schemaTable.Columns.Add(colvarSignature)

				Dim colvarBio As New TableSchema.TableColumn(schemaTable)
				colvarBio.ColumnName = "bio"
				colvarBio.DataType = DbType.String
				colvarBio.MaxLength = 1024
				colvarBio.AutoIncrement = False
				colvarBio.IsNullable = False
				colvarBio.IsPrimaryKey = False
				colvarBio.IsForeignKey = False
				colvarBio.IsReadOnly = False
				colvarBio.DefaultSetting = "('')"

				schemaTable.Columns.Add(colvarBio)

				Dim colvarSortdesc As New TableSchema.TableColumn(schemaTable)
				colvarSortdesc.ColumnName = "sortdesc"
				colvarSortdesc.DataType = DbType.Boolean
				colvarSortdesc.MaxLength = 0
				colvarSortdesc.AutoIncrement = False
				colvarSortdesc.IsNullable = False
				colvarSortdesc.IsPrimaryKey = False
				colvarSortdesc.IsForeignKey = False
				colvarSortdesc.IsReadOnly = False
				' ((0)) stands for false and ((1)) for true: sortdesc and showemail start false,
				' and the avatar, signature and watch-email flags start true.
				colvarSortdesc.DefaultSetting = "((0))"

				schemaTable.Columns.Add(colvarSortdesc)

				Dim colvarMsgsperpage As New TableSchema.TableColumn(schemaTable)
				colvarMsgsperpage.ColumnName = "msgsperpage"
				colvarMsgsperpage.DataType = DbType.Int32
				colvarMsgsperpage.MaxLength = 0
				colvarMsgsperpage.AutoIncrement = False
				colvarMsgsperpage.IsNullable = False
				colvarMsgsperpage.IsPrimaryKey = False
				colvarMsgsperpage.IsForeignKey = False
				colvarMsgsperpage.IsReadOnly = False
				' Ten messages per page unless the caller sets another Int32.
				colvarMsgsperpage.DefaultSetting = "((10))"

				schemaTable.Columns.Add(colvarMsgsperpage)

				Dim colvarShowavatars As New TableSchema.TableColumn(schemaTable)
				colvarShowavatars.ColumnName = "showavatars"
				colvarShowavatars.DataType = DbType.Boolean
				colvarShowavatars.MaxLength = 0
				colvarShowavatars.AutoIncrement = False
				colvarShowavatars.IsNullable = False
				colvarShowavatars.IsPrimaryKey = False
				colvarShowavatars.IsForeignKey = False
				colvarShowavatars.IsReadOnly = False
				colvarShowavatars.DefaultSetting = "((1))"

				schemaTable.Columns.Add(colvarShowavatars)

				Dim colvarShowsignatures As New TableSchema.TableColumn(schemaTable)
				colvarShowsignatures.ColumnName = "showsignatures"
				colvarShowsignatures.DataType = DbType.Boolean
				colvarShowsignatures.MaxLength = 0
				colvarShowsignatures.AutoIncrement = False
				colvarShowsignatures.IsNullable = False
				colvarShowsignatures.IsPrimaryKey = False
				colvarShowsignatures.IsForeignKey = False
				colvarShowsignatures.IsReadOnly = False
				colvarShowsignatures.DefaultSetting = "((1))"

				schemaTable.Columns.Add(colvarShowsignatures)

				Dim colvarSendwatchemails As New TableSchema.TableColumn(schemaTable)
				colvarSendwatchemails.ColumnName = "sendwatchemails"
				colvarSendwatchemails.DataType = DbType.Boolean
				colvarSendwatchemails.MaxLength = 0
				colvarSendwatchemails.AutoIncrement = False
				colvarSendwatchemails.IsNullable = False
				colvarSendwatchemails.IsPrimaryKey = False
				colvarSendwatchemails.IsForeignKey = False
				colvarSendwatchemails.IsReadOnly = False
				colvarSendwatchemails.DefaultSetting = "((1))"

				schemaTable.Columns.Add(colvarSendwatchemails)

				Dim colvarShowemail As New TableSchema.TableColumn(schemaTable)
				colvarShowemail.ColumnName = "showemail"
				colvarShowemail.DataType = DbType.Boolean
				colvarShowemail.MaxLength = 0
				colvarShowemail.AutoIncrement = False
				colvarShowemail.IsNullable = False
				colvarShowemail.IsPrimaryKey = False
				colvarShowemail.IsForeignKey = False
				colvarShowemail.IsReadOnly = False
				colvarShowemail.DefaultSetting = "((0))"

				schemaTable.Columns.Add(colvarShowemail)

				' Once BaseSchema is assigned, the Schema property stops calling setup. The
				' provider registration that follows lets the table be found by name.
				BaseSchema = schemaTable
				' add this schema to the provider
				' so we can query it later
				DataService.Providers("ProgressDB").AddSchema("MembersForums", schemaTable)
			End If
		End Sub
#End Region
#Region "Query Accessor"
		''' <summary>
		''' Goes through Schema, so the table description exists before the Query object is created.
		''' </summary>
		Public Shared Function CreateQuery() As Query
			Return New Query(Schema)
		End Function
#End Region

#Region "Properties"

		''' <summary>
		''' Properties store values in the base class under the lower-case column names.
		''' XmlAttribute writes each one as an attribute with the capitalised name.
		''' </summary>
		<XmlAttribute("Memberid")> _
		Public Property Memberid As Guid
			Get
				Return GetColumnValue(Of Guid)("memberid")
			End Get
			Set(ByVal value As Guid)
				SetColumnValue("memberid", value)
			End Set
		End Property
		<XmlAttribute("Newmsgthreshold")> _
		Public Property Newmsgthreshold As DateTime
			Get
				Return GetColumnValue(Of DateTime)("newmsgthreshold")
			End Get
			Set(ByVal value As DateTime)
				SetColumnValue("newmsgthreshold", value)
			End Set
		End Property
		<XmlAttribute("Signature")> _
		Public Property Signature As String
			Get
				Return GetColumnValue(Of String)("signature")
			End Get
			Set(ByVal value As String)
				SetColumnValue("signature", value)
			End Set
		End Property
		<XmlAttribute("Bio")> _
		Public Property Bio As String
			Get
				Return GetColumnValue(Of String)("bio")
			End Get
			Set(ByVal value As String)
				SetColumnValue("bio", value)
			End Set
		End Property
		<XmlAttribute("Sortdesc")> _
		Public Property Sortdesc As Boolean
			Get
				Return GetColumnValue(Of Boolean)("sortdesc")
			End Get
			Set(ByVal value As Boolean)
				SetColumnValue("sortdesc", value)
			End Set
		End Property
		<XmlAttribute("Msgsperpage")> _
		Public Property Msgsperpage As Integer
			Get
				Return GetColumnValue(Of Integer)("msgsperpage")
			End Get
			Set(ByVal value As Integer)
				SetColumnValue("msgsperpage", value)
			End Set
		End Property
		<XmlAttribute("Showavatars")> _
		Public Property Showavatars As Boolean
			Get
				Return GetColumnValue(Of Boolean)("showavatars")
			End Get
			Set(ByVal value As Boolean)
				SetColumnValue("showavatars", value)
			End Set
		End Property
		<XmlAttribute("Showsignatures")> _
		Public Property Showsignatures As Boolean
			Get
				Return GetColumnValue(Of Boolean)("showsignatures")
			End Get
			Set(ByVal value As Boolean)
				SetColumnValue("showsignatures", value)
			End Set
		End Property
		<XmlAttribute("Sendwatchemails")> _
		Public Property Sendwatchemails As Boolean
			Get
				Return GetColumnValue(Of Boolean)("sendwatchemails")
			End Get
			Set(ByVal value As Boolean)
				SetColumnValue("sendwatchemails", value)
			End Set
		End Property
		<XmlAttribute("Showemail")> _
		Public Property Showemail As Boolean
			Get
				Return GetColumnValue(Of Boolean)("showemail")
			End Get
			Set(ByVal value As Boolean)
				SetColumnValue("showemail", value)
			End Set
		End Property

#End Region

		#Region "Typed Columns"

	
		''' <summary>Insert a single record into the database.</summary>
		''' <param name="varMemberid"></param>
		''' <param name="varNewmsgthreshold"></param>
		''' <param name="varSignature"></param>
		''' <param name="varBio"></param>
		''' <param name="varSortdesc"></param>
		''' <param name="varMsgsperpage"></param>
		''' <param name="varShowavatars"></param>
		''' <param name="varShowsignatures"></param>
		''' <param name="varSendwatchemails"></param>
		''' <param name="varShowemail"></param>
		Public Shared Sub Insert(varMemberid as Guid,varNewmsgthreshold as DateTime,varSignature as String,varBio as String,varSortdesc as Boolean,varMsgsperpage as Integer,varShowavatars as Boolean,varShowsignatures as Boolean,varSendwatchemails as Boolean,varShowemail as Boolean)
			' A fresh record is marked new, so Save inserts it. Every column is assigned,
			' overriding the defaults.
			Dim item as New MembersForums()
			item.Memberid = varMemberid
			item.Newmsgthreshold = varNewmsgthreshold
			item.Signature = varSignature
			item.Bio = varBio
			item.Sortdesc = varSortdesc
			item.Msgsperpage = varMsgsperpage
			item.Showavatars = varShowavatars
			item.Showsignatures = varShowsignatures
			item.Sendwatchemails = varSendwatchemails
			item.Showemail = varShowemail
		
			' Under ASP.NET the request user's name is handed to Save; outside a request the
			' thread principal's name is used instead.
			if System.Web.HttpContext.Current IsNot Nothing then
				item.Save(System.Web.HttpContext.Current.User.Identity.Name)
			Else
				item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
			End If
		End Sub

		''' <summary>Update a single record in the database.</summary>
		''' <param name="varMemberid"></param>
		''' <param name="varNewmsgthreshold"></param>
		''' <param name="varSignature"></param>
		''' <param name="varBio"></param>
		''' <param name="varSortdesc"></param>
		''' <param name="varMsgsperpage"></param>
		''' <param name="varShowavatars"></param>
		''' <param name="varShowsignatures"></param>
		''' <param name="varSendwatchemails"></param>
		''' <param name="varShowemail"></param>
		Public Shared Sub Update(varMemberid as Guid,varNewmsgthreshold as DateTime,varSignature as String,varBio as String,varSortdesc as Boolean,varMsgsperpage as Integer,varShowavatars as Boolean,varShowsignatures as Boolean,varSendwatchemails as Boolean,varShowemail as Boolean)
			' The stored row is never read, so every column is replaced by the arguments, whether
			' or not the caller meant to change it.
			Dim item as New MembersForums()
			item.Memberid = varMemberid
			item.Newmsgthreshold = varNewmsgthreshold
			item.Signature = varSignature
			item.Bio = varBio
			item.Sortdesc = varSortdesc
			item.Msgsperpage = varMsgsperpage
			item.Showavatars = varShowavatars
			item.Showsignatures = varShowsignatures
			item.Sendwatchemails = varSendwatchemails
			item.Showemail = varShowemail
		
			' Without this line the record stays marked new from its constructor, and Save would
			' attempt an insert with an existing memberid instead of an update.
			item.IsNew = False

			if System.Web.HttpContext.Current IsNot Nothing then
				item.Save(System.Web.HttpContext.Current.User.Identity.Name)
			Else
				item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
			End If
		End Sub
	
		#End Region

		#Region "Columns Struct"
		''' <summary>
		''' Shared string names of the ten columns, spelled as in GetTableSchema, for name-based
		''' loading and filtering.
		''' </summary>
		Public Structure Columns
			''' <summary>
			''' A Visual Basic Structure must have at least one instance member; all the others here
			''' are Shared.
			''' </summary>
			Dim x as Integer
			Public Shared Memberid As String = "memberid"
			Public Shared Newmsgthreshold As String = "newmsgthreshold"
			Public Shared Signature As String = "signature"
			Public Shared Bio As String = "bio"
			Public Shared Sortdesc As String = "sortdesc"
			Public Shared Msgsperpage As String = "msgsperpage"
			Public Shared Showavatars As String = "showavatars"
			Public Shared Showsignatures As String = "showsignatures"
			Public Shared Sendwatchemails As String = "sendwatchemails"
			Public Shared Showemail As String = "showemail"
		End Structure
		#End Region
	End Class
End Namespace
