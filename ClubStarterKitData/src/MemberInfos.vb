' Maps the dbo MemberInfo table, keyed by a member Guid, to a SubSonic ActiveRecord type with a
' matching collection. Schema setup runs once, on the first construction or Schema access, and
' registers the table with the ClubStarterKitData provider. Besides typed column properties, the
' type reads the member's MembersThreads rows and manages the member-to-thread link table. It can
' read the joined Threads, replace the whole set of links from three input shapes, or delete them.
' Shared Insert and Update helpers save a filled record under the current user's name.
Option Explicit On 
Option Strict On

Imports System
Imports System.Xml.Serialization
Imports SubSonic
Imports SubSonic.Utilities
''' <summary>
''' Collection of MemberInfo rows, with loading supplied by the ActiveList base.
''' </summary>
<Serializable()> _
Public Class MemberInfoCollection
    Inherits ActiveList(Of MemberInfo, MemberInfoCollection)
End Class

<Serializable()> _
Public Class MemberInfo
    Inherits ActiveRecord(Of MemberInfo)
#Region "Schema Accessor"
    ''' <summary>
    ''' Every constructor calls this first, so the schema exists before defaults or loading run.
    ''' </summary>
    Protected Shared Sub SetSQLProps()
        GetTableSchema()
    End Sub

    Public Shared ReadOnly Property Schema() As TableSchema.Table
        Get
            ' Builds the schema lazily for callers such as the shared many-to-many helpers, which
            ' read Schema.Provider.Name without creating a record.
            If BaseSchema Is Nothing Then
                SetSQLProps()
            End If
            Return BaseSchema
        End Get
    End Property

    Private Shared Sub GetTableSchema()
        ' Runs the build only once; afterwards the stored table is reused.
        If Not IsSchemaInitialized Then
            'Schema declaration
            Dim tbl As TableSchema.Table = New TableSchema.Table("MemberInfo", TableType.Table, DataService.GetInstance("ClubStarterKitData"))
            tbl.Columns = New TableSchema.TableColumnCollection()
            tbl.SchemaName = "dbo"
            'columns

            Dim colvarAddress As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarAddress.ColumnName = "address"
            colvarAddress.DataType = DbType.String
            colvarAddress.MaxLength = 500
            colvarAddress.AutoIncrement = False
            colvarAddress.IsNullable = True
            colvarAddress.IsPrimaryKey = False
            colvarAddress.IsForeignKey = False
            colvarAddress.IsReadOnly = False
            tbl.Columns.Add(colvarAddress)

            Dim colvarPhone As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarPhone.ColumnName = "phone"
            colvarPhone.DataType = DbType.String
            colvarPhone.MaxLength = 50
            colvarPhone.AutoIncrement = False
            colvarPhone.IsNullable = True
            colvarPhone.IsPrimaryKey = False
            colvarPhone.IsForeignKey = False
            colvarPhone.IsReadOnly = False
            tbl.Columns.Add(colvarPhone)

            Dim colvarFirstname As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarFirstname.ColumnName = "firstname"
            colvarFirstname.DataType = DbType.String
            colvarFirstname.MaxLength = 50
            colvarFirstname.AutoIncrement = False
            colvarFirstname.IsNullable = True
            colvarFirstname.IsPrimaryKey = False
            colvarFirstname.IsForeignKey = False
            colvarFirstname.IsReadOnly = False
            tbl.Columns.Add(colvarFirstname)

            Dim colvarLastname As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarLastname.ColumnName = "lastname"
            colvarLastname.DataType = DbType.String
            colvarLastname.MaxLength = 50
            colvarLastname.AutoIncrement = False
            colvarLastname.IsNullable = True
            colvarLastname.IsPrimaryKey = False
            colvarLastname.IsForeignKey = False
            colvarLastname.IsReadOnly = False
            tbl.Columns.Add(colvarLastname)

            Dim colvarAvatar As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarAvatar.ColumnName = "avatar"
            colvarAvatar.DataType = DbType.Binary
            ' Avatar is binary with the largest Int32 length, so SubSonic treats its size as
            ' unbounded.
            colvarAvatar.MaxLength = 2147483647
            colvarAvatar.AutoIncrement = False
            colvarAvatar.IsNullable = True
            colvarAvatar.IsPrimaryKey = False
            colvarAvatar.IsForeignKey = False
            colvarAvatar.IsReadOnly = False
            tbl.Columns.Add(colvarAvatar)

            Dim colvarMemberid As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarMemberid.ColumnName = "memberid"
            colvarMemberid.DataType = DbType.Guid
            colvarMemberid.MaxLength = 0
            colvarMemberid.AutoIncrement = False
            colvarMemberid.IsNullable = False
            ' memberid is the only primary key and is neither auto-incrementing nor nullable, so
            ' Insert must be given the Guid.
            colvarMemberid.IsPrimaryKey = True
            colvarMemberid.IsForeignKey = False
            colvarMemberid.IsReadOnly = False
            tbl.Columns.Add(colvarMemberid)

            Dim colvarNewsletter As TableSchema.TableColumn = New TableSchema.TableColumn(tbl)
            colvarNewsletter.ColumnName = "newsletter"
            colvarNewsletter.DataType = DbType.Boolean
            colvarNewsletter.MaxLength = 0
            colvarNewsletter.AutoIncrement = False
            ' Newsletter may be null, which is why its property is a Nullable(Of Boolean) rather
            ' than a Boolean.
            colvarNewsletter.IsNullable = True
            colvarNewsletter.IsPrimaryKey = False
            colvarNewsletter.IsForeignKey = False
            colvarNewsletter.IsReadOnly = False
            tbl.Columns.Add(colvarNewsletter)

            ' Stores the table as this type's schema and registers it with the provider under the
            ' MemberInfo name, so later queries can resolve its columns.
            BaseSchema = tbl
            ' add this schema to the provider
            ' so we can query it later
            DataService.Providers("ClubStarterKitData").AddSchema("MemberInfo", tbl)
        End If
    End Sub
#End Region

#Region "Querying"
    Public Shared Function CreateQuery() As Query
        Return New Query(Schema)
    End Function
#End Region

#Region ".ctors"
    Public Sub New()
        SetSQLProps()
        InitSetDefaults()
        MarkNew()
    End Sub

    Public Sub New(ByVal useDatabaseDefaults As Boolean)
        SetSQLProps()
        ' Database defaults are applied only when useDatabaseDefaults is True; otherwise no
        ' defaults are set at all.
        If useDatabaseDefaults Then
            ForceDefaults()
        End If
        MarkNew()
    End Sub

    ''' <summary>
    ''' Loads the member whose memberid equals keyID, so keyID should be that member's Guid.
    ''' </summary>
    Public Sub New(ByVal keyID As Object)
        SetSQLProps()
        InitSetDefaults()
        LoadByKey(keyID)
    End Sub

    Public Sub New(ByVal columnName As String, ByVal columnValue As Object)
        SetSQLProps()
        InitSetDefaults()
        LoadByParam(columnName, columnValue)
    End Sub


    Private Sub InitSetDefaults()
        SetDefaults()
    End Sub
#End Region

#Region "Props"
    <XmlAttribute("Address")> _
    Public Property Address() As String
        Get
            Return GetColumnValue(Of String)("address")
        End Get
        Set(ByVal value As String)
            SetColumnValue("address", value)
        End Set
    End Property

    <XmlAttribute("Phone")> _
    Public Property Phone() As String
        Get
            Return GetColumnValue(Of String)("phone")
        End Get
        Set(ByVal value As String)
            SetColumnValue("phone", value)
        End Set
    End Property

    <XmlAttribute("Firstname")> _
    Public Property Firstname() As String
        Get
            Return GetColumnValue(Of String)("firstname")
        End Get
        Set(ByVal value As String)
            SetColumnValue("firstname", value)
        End Set
    End Property

    <XmlAttribute("Lastname")> _
    Public Property Lastname() As String
        Get
            Return GetColumnValue(Of String)("lastname")
        End Get
        Set(ByVal value As String)
            SetColumnValue("lastname", value)
        End Set
    End Property

    <XmlAttribute("Avatar")> _
    Public Property Avatar() As Byte()
        Get
            Return GetColumnValue(Of Byte())("avatar")
        End Get
        Set(ByVal value As Byte())
            SetColumnValue("avatar", value)
        End Set
    End Property

    <XmlAttribute("Memberid")> _
    Public Property Memberid() As Guid
        Get
            ' Reads the key as a Guid; the many-to-many helpers below use this value as the member
            ' filter.
            Return GetColumnValue(Of Guid)("memberid")
        End Get
        Set(ByVal value As Guid)
            SetColumnValue("memberid", value)
        End Set
    End Property

    <XmlAttribute("Newsletter")> _
    Public Property Newsletter() As System.Nullable(Of Boolean)
        Get
            ' Typed as Nullable so that a null column value can be represented alongside True and
            ' False.
            Return GetColumnValue(Of System.Nullable(Of Boolean))("newsletter")
        End Get
        Set(ByVal value As System.Nullable(Of Boolean))
            SetColumnValue("newsletter", value)
        End Set
    End Property

#End Region

#Region "ForeignKey Properties"

    Public Function MembersThreadsRecords() As MembersThreadsCollection
        ' Loads each MembersThreads row whose memberid equals this record's key, using the column
        ' name from that type's Columns structure.
        Return New MembersThreadsCollection(). _
            Where(MembersThreads.Columns.Memberid, Memberid). _
            Load()
    End Function
#End Region

#Region "Many To Many Helpers"

#Region "Threads"

    Public Function GetThreadsCollection() As ThreadsCollection
        ' Instance shortcut that passes this record's Memberid to the shared overload.
        Return GetThreadsCollection(Memberid)
    End Function

    Public Shared Function GetThreadsCollection(ByVal varMemberid As Guid) As ThreadsCollection
        ' Selects all columns of the joined Threads and MembersThreads rows for one member,
        ' passing the Guid as a typed parameter rather than concatenating it into the SQL.
        Dim cmd As New QueryCommand("SELECT * FROM Threads INNER JOIN MembersThreads ON Threads.threadid=MembersThreads.threadid WHERE MembersThreads.memberid=@memberid", Schema.Provider.Name)
        cmd.AddParameter("@memberid", varMemberid, System.Data.DbType.Guid)
        Dim rdr As IDataReader = DataService.GetReader(cmd)
        Dim coll As New ThreadsCollection
        ' The reader is closed after the rows load, and a member with no links yields an empty
        ' collection.
        coll.LoadAndCloseReader(rdr)
        Return coll
    End Function

    ''' <summary>
    ''' Replaces a member's thread links. First the existing MembersThreads rows for the member are
    ''' removed in one transaction. Then one row per thread in items is saved, with lastread set to
    ''' the current time.
    ''' </summary>
    Public Shared Sub SaveThreadsMap(ByVal varMemberid As Guid, ByVal items As ThreadsCollection)
        Dim qc As New QueryCommandCollection()
        Dim x As New QueryCommand("DELETE FROM MembersThreads WHERE memberid=@memberid", Schema.Provider.Name)
        x.AddParameter("@memberid", varMemberid)
        qc.Add(x)
        ' The delete completes before the loop starts; each insert after it is saved on its own,
        ' outside that transaction.
        DataService.ExecuteTransaction(qc)

        ' An empty items collection leaves the member with no links at all.
        For Each varThreadid As Threads In items
            Dim varMembersThreads As MembersThreads = New MembersThreads()
            varMembersThreads.SetColumnValue("memberid", varMemberid)
            varMembersThreads.SetColumnValue("lastread", DateTime.Now)
            ' The thread id comes from each Threads record's primary key value.
            varMembersThreads.SetColumnValue("threadid", varThreadid.GetPrimaryKeyValue())
            varMembersThreads.Save()
        Next

    End Sub
    ''' <summary>
    ''' Performs the same replacement from a list control. Only selected items become links, so a
    ''' list with nothing selected removes all of the member's links.
    ''' </summary>
    Public Shared Sub SaveThreadsMap(ByVal varMemberid As Guid, ByVal itemList As System.Web.UI.WebControls.ListItemCollection)
        Dim qc As New QueryCommandCollection()
        Dim x As New QueryCommand("DELETE FROM MembersThreads WHERE memberid=@memberid", Schema.Provider.Name)
        x.AddParameter("@memberid", varMemberid)
        qc.Add(x)
        DataService.ExecuteTransaction(qc)

        For Each l As System.Web.UI.WebControls.ListItem In itemList
            If l.Selected Then
                Dim varMembersThreads As MembersThreads = New MembersThreads()
                varMembersThreads.SetColumnValue("memberid", varMemberid)
                varMembersThreads.SetColumnValue("lastread", DateTime.Now)
                ' The item's Value string is stored as threadid as it stands.
                varMembersThreads.SetColumnValue("threadid", l.Value)
                varMembersThreads.Save()
            End If
        Next

    End Sub

    ''' <summary>
    ''' Performs the same replacement from raw thread ids. Each entry produces one saved link; for
    ''' example, {4, 9} yields two rows for the member.
    ''' </summary>
    Public Shared Sub SaveThreadsMap(ByVal varMemberid As Guid, ByVal itemList() As Integer)
        Dim qc As New QueryCommandCollection()
        Dim x As New QueryCommand("DELETE FROM MembersThreads WHERE memberid=@memberid", Schema.Provider.Name)
        x.AddParameter("@memberid", varMemberid)
        qc.Add(x)
        DataService.ExecuteTransaction(qc)

        For Each varThreadid As Integer In itemList
            Dim varMembersThreads As MembersThreads = New MembersThreads()
            varMembersThreads.SetColumnValue("memberid", varMemberid)
            varMembersThreads.SetColumnValue("lastread", DateTime.Now)
            varMembersThreads.SetColumnValue("threadid", varThreadid)
            varMembersThreads.Save()
        Next

    End Sub

    ''' <summary>
    ''' Removes all of the member's thread links with a single command and no transaction, leaving
    ''' the Threads rows themselves untouched.
    ''' </summary>
    Public Shared Sub DeleteThreadsMap(ByVal varMemberid As Guid)
        Dim cmd As New QueryCommand("DELETE FROM MembersThreads WHERE memberid=@memberid", Schema.Provider.Name)
        cmd.AddParameter("@memberid", varMemberid)
        DataService.ExecuteQuery(cmd)
    End Sub

#End Region


#End Region

#Region "Insert Methods"
    ''' <summary>
    ''' Because memberid is the key and is not generated, the caller's Guid decides which member row
    ''' is created.
    ''' </summary>
    Public Shared Sub Insert(ByVal varAddress As String, ByVal varPhone As String, ByVal varFirstname As String, ByVal varLastname As String, ByVal varAvatar As Byte(), ByVal varMemberid As Guid, ByVal varNewsletter As System.Nullable(Of Boolean))
        Dim item As New MemberInfo()
        item.Address = varAddress
        item.Phone = varPhone
        item.Firstname = varFirstname
        item.Lastname = varLastname
        item.Avatar = varAvatar
        item.Memberid = varMemberid
        item.Newsletter = varNewsletter
        ' Save gets the request user's name, or the thread principal's name when no HttpContext is
        ' present.
        If System.Web.HttpContext.Current IsNot Nothing Then
            item.Save(System.Web.HttpContext.Current.User.Identity.Name)
        Else
            item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
        End If
    End Sub
#End Region

#Region "Update Methods"
    Public Shared Sub Update(ByVal varAddress As String, ByVal varPhone As String, ByVal varFirstname As String, ByVal varLastname As String, ByVal varAvatar As Byte(), ByVal varMemberid As Guid, ByVal varNewsletter As System.Nullable(Of Boolean))
        Dim item As New MemberInfo()
        item.Address = varAddress
        item.Phone = varPhone
        item.Firstname = varFirstname
        item.Lastname = varLastname
        item.Avatar = varAvatar
        item.Memberid = varMemberid
        item.Newsletter = varNewsletter
        ' Clearing IsNew turns Save into an update of the row whose memberid matches varMemberid;
        ' all seven columns are set from the arguments first.
        item.IsNew = False
        If System.Web.HttpContext.Current IsNot Nothing Then
            item.Save(System.Web.HttpContext.Current.User.Identity.Name)
        Else
            item.Save(System.Threading.Thread.CurrentPrincipal.Identity.Name)
        End If
    End Sub
#End Region

#Region "Columns Struct"
    Public Structure Columns
        Public Shared Address As String = "address"
        Public Shared Phone As String = "phone"
        Public Shared Firstname As String = "firstname"
        Public Shared Lastname As String = "lastname"
        Public Shared Avatar As String = "avatar"
        Public Shared Memberid As String = "memberid"
        Public Shared Newsletter As String = "newsletter"
        ''' <summary>
        ''' This field exists because a Visual Basic structure must declare at least one instance
        ''' member; the column names are in the shared fields above.
        ''' </summary>
        Dim x As Integer
    End Structure
#End Region
End Class
