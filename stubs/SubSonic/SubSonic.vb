' A small working stand-in for SubSonic 2, the data-access library that the record classes,
' collections, controllers and SPs were written against, which no package registry serves. It is
' written from those callers alone and holds only the members they call, plus what a caller of SPs
' needs to run a procedure and read its output values. SQL is built from each record's registered
' TableSchema and runs on MariaDB through MySqlConnector. A provider name is the name of a
' connection string in the program's configuration file; a QueryCommand that names no provider
' uses the one that the appSettings key "SubSonic.DefaultProvider" names.

Public Enum TableType
    Table
End Enum

Public Enum QueryType
    [Select]
    Delete
End Enum

Public Class TableSchema

    Public Class Table
        Public Sub New(ByVal tableName As String, ByVal tableType As TableType, ByVal provider As DataProvider)
            Name = tableName
            Me.Provider = provider
        End Sub

        Friend ReadOnly Name As String
        Public Property Columns As TableColumnCollection
        Public Property SchemaName As String
        Public ReadOnly Property Provider As DataProvider

        Friend ReadOnly Property QualifiedName As String
            Get
                Return If(SchemaName Is Nothing, "", Quote(SchemaName) & ".") & Quote(Name)
            End Get
        End Property

        Friend ReadOnly Property PrimaryKey As TableColumn
            Get
                Return Columns.First(Function(c) c.IsPrimaryKey)
            End Get
        End Property

        Friend Function Column(ByVal columnName As String) As TableColumn
            Return Columns.FirstOrDefault(Function(c) String.Equals(c.ColumnName, columnName, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Public Class TableColumn
        Public Sub New(ByVal table As Table)
        End Sub

        Public Property ColumnName As String
        Public Property DataType As DbType
        Public Property MaxLength As Integer
        Public Property AutoIncrement As Boolean
        Public Property IsNullable As Boolean
        Public Property IsPrimaryKey As Boolean
        Public Property IsForeignKey As Boolean
        Public Property IsReadOnly As Boolean
        Public Property DefaultSetting As String
        Public Property ForeignKeyTableName As String

        ''' <summary>
        ''' The value of DefaultSetting, the database's default in its parenthesised form:
        ''' ('text'), ((number)), with 0 and 1 as False and True on a Boolean, or (getdate()).
        ''' </summary>
        Friend Function DefaultValue() As Object
            Dim text As String = DefaultSetting.Trim()
            While text.StartsWith("(") AndAlso text.EndsWith(")") AndAlso Not text.EndsWith("()")
                text = text.Substring(1, text.Length - 2).Trim()
            End While
            If text.Equals("getdate()", StringComparison.OrdinalIgnoreCase) Then Return DateTime.Now
            If text.StartsWith("'") Then text = text.Substring(1, text.Length - 2).Replace("''", "'")
            If DataType = DbType.DateTime Then Return DateTime.ParseExact(text, "yyyyMMdd", CultureInfo.InvariantCulture)
            If DataType = DbType.Boolean Then Return text <> "0"
            Return ToColumnType(text)
        End Function

        ''' <summary>Converts a value to the .NET type that this column holds.</summary>
        Friend Function ToColumnType(ByVal value As Object) As Object
            Select Case DataType
                Case DbType.Int32 : Return ConvertTo(value, GetType(Integer))
                Case DbType.Boolean : Return ConvertTo(value, GetType(Boolean))
                Case DbType.Guid : Return ConvertTo(value, GetType(Guid))
                Case DbType.DateTime : Return ConvertTo(value, GetType(DateTime))
                Case DbType.String : Return ConvertTo(value, GetType(String))
                Case Else : Return value
            End Select
        End Function
    End Class

    Public Class TableColumnCollection
        Inherits List(Of TableColumn)
    End Class

    Friend Shared Function Quote(ByVal name As String) As String
        Return "`" & name.Replace("`", "``") & "`"
    End Function

    Friend Shared Function ConvertTo(ByVal value As Object, ByVal target As Type) As Object
        If value Is Nothing OrElse value Is DBNull.Value Then Return Nothing
        If target.IsInstanceOfType(value) Then Return value
        If target Is GetType(Guid) Then
            If TypeOf value Is Byte() Then Return New Guid(DirectCast(value, Byte()))
            Return New Guid(value.ToString())
        End If
        Return Convert.ChangeType(value, target, CultureInfo.InvariantCulture)
    End Function
End Class

''' <summary>One named data provider: a connection string in the configuration file.</summary>
Public Class DataProvider
    Private ReadOnly schemas As New Dictionary(Of String, TableSchema.Table)(StringComparer.OrdinalIgnoreCase)

    Friend Sub New(ByVal providerName As String)
        Name = providerName
    End Sub

    Public ReadOnly Property Name As String

    Public Sub AddSchema(ByVal tableName As String, ByVal schema As TableSchema.Table)
        SyncLock schemas
            schemas(tableName) = schema
        End SyncLock
    End Sub

    Friend Function OpenConnection() As MySqlConnection
        Dim setting As ConnectionStringSettings = ConfigurationManager.ConnectionStrings(If(Name, ""))
        If setting Is Nothing Then
            Throw New ConfigurationErrorsException("The configuration file has no connection string named '" & Name & "'.")
        End If
        Dim connection As New MySqlConnection(setting.ConnectionString)
        connection.Open()
        Return connection
    End Function
End Class

Public NotInheritable Class DataService
    Private Shared ReadOnly instances As New Dictionary(Of String, DataProvider)(StringComparer.OrdinalIgnoreCase)

    Public Shared Function GetInstance(ByVal providerName As String) As DataProvider
        SyncLock instances
            Dim provider As DataProvider = Nothing
            If Not instances.TryGetValue(providerName, provider) Then
                provider = New DataProvider(providerName)
                instances.Add(providerName, provider)
            End If
            Return provider
        End SyncLock
    End Function

    Public Shared ReadOnly Property Providers(ByVal providerName As String) As DataProvider
        Get
            Return GetInstance(providerName)
        End Get
    End Property

    ''' <summary>
    ''' Returns an open reader on a connection of its own, which closing the reader closes, so
    ''' other commands may run while it is open.
    ''' </summary>
    Public Shared Function GetReader(ByVal cmd As QueryCommand) As IDataReader
        Dim connection As MySqlConnection = cmd.Provider.OpenConnection()
        Try
            Return cmd.Build(connection, Nothing).ExecuteReader(CommandBehavior.CloseConnection)
        Catch
            connection.Dispose()
            Throw
        End Try
    End Function

    ''' <summary>Runs the command and returns the number of rows it affected.</summary>
    Public Shared Function ExecuteQuery(ByVal cmd As QueryCommand) As Integer
        Using connection As MySqlConnection = cmd.Provider.OpenConnection()
            Return cmd.Run(connection, Nothing)
        End Using
    End Function

    ''' <summary>Runs every command in one transaction and commits it.</summary>
    Public Shared Sub ExecuteTransaction(ByVal commands As QueryCommandCollection)
        If commands.Count = 0 Then Return
        Using connection As MySqlConnection = commands(0).Provider.OpenConnection()
            Using transaction As MySqlTransaction = connection.BeginTransaction()
                For Each cmd As QueryCommand In commands
                    cmd.Run(connection, transaction)
                Next
                transaction.Commit()
            End Using
        End Using
    End Sub
End Class

Public Class QueryCommand
    Friend ReadOnly CommandSql As String
    Friend ReadOnly ProviderName As String
    Friend CommandType As CommandType = CommandType.Text
    Friend ReadOnly Parameters As New List(Of MySqlParameter)

    Public Sub New(ByVal sql As String)
        Me.New(sql, ConfigurationManager.AppSettings("SubSonic.DefaultProvider"))
    End Sub

    Public Sub New(ByVal sql As String, ByVal providerName As String)
        CommandSql = sql
        Me.ProviderName = providerName
    End Sub

    Public Sub AddParameter(ByVal name As String, ByVal value As Object)
        Parameters.Add(New MySqlParameter With {.ParameterName = name, .Value = If(value, DBNull.Value)})
    End Sub

    Public Sub AddParameter(ByVal name As String, ByVal value As Object, ByVal dbType As DbType)
        Parameters.Add(New MySqlParameter With {.ParameterName = name, .DbType = dbType, .Value = If(value, DBNull.Value)})
    End Sub

    Public Sub AddOutputParameter(ByVal name As String, ByVal dbType As DbType)
        Parameters.Add(New MySqlParameter With {.ParameterName = name, .DbType = dbType, .Direction = ParameterDirection.Output})
    End Sub

    Friend ReadOnly Property Provider As DataProvider
        Get
            Return DataService.GetInstance(If(ProviderName, ""))
        End Get
    End Property

    Friend Function Build(ByVal connection As MySqlConnection, ByVal transaction As MySqlTransaction) As MySqlCommand
        Dim cmd As New MySqlCommand(CommandSql, connection, transaction) With {.CommandType = CommandType}
        For Each parameter As MySqlParameter In Parameters
            cmd.Parameters.Add(parameter.Clone())
        Next
        Return cmd
    End Function

    ''' <summary>Runs the command, copies back its output values and returns the rows affected.</summary>
    Friend Function Run(ByVal connection As MySqlConnection, ByVal transaction As MySqlTransaction) As Integer
        Using cmd As MySqlCommand = Build(connection, transaction)
            Dim affected As Integer = cmd.ExecuteNonQuery()
            For i As Integer = 0 To Parameters.Count - 1
                If Parameters(i).Direction <> ParameterDirection.Input Then Parameters(i).Value = cmd.Parameters(i).Value
            Next
            Return affected
        End Using
    End Function
End Class

Public Class QueryCommandCollection
    Inherits List(Of QueryCommand)
End Class

Public Class StoredProcedure
    Public Sub New(ByVal spName As String, ByVal provider As DataProvider)
        Command = New QueryCommand(spName, provider.Name) With {.CommandType = CommandType.StoredProcedure}
    End Sub

    Public ReadOnly Property Command As QueryCommand

    ''' <summary>Runs the procedure; its output values are then in OutputValues.</summary>
    Public Function Execute() As Integer
        Return DataService.ExecuteQuery(Command)
    End Function

    ''' <summary>Runs the procedure and returns a reader over the rows it selects.</summary>
    Public Function GetReader() As IDataReader
        Return DataService.GetReader(Command)
    End Function

    ''' <summary>The output parameters' values after Execute, in the order they were added; NULL is Nothing.</summary>
    Public ReadOnly Property OutputValues As List(Of Object)
        Get
            Return Command.Parameters.Where(Function(p) p.Direction <> ParameterDirection.Input).
                Select(Function(p) If(p.Value Is DBNull.Value, Nothing, p.Value)).ToList()
        End Get
    End Property
End Class

Public Class Query
    Private ReadOnly table As TableSchema.Table
    Private ReadOnly conditions As New List(Of KeyValuePair(Of String, Object))

    Public Sub New(ByVal table As TableSchema.Table)
        Me.table = table
    End Sub

    Public Property QueryType As QueryType

    Public Function AddWhere(ByVal columnName As String, ByVal value As Object) As Query
        conditions.Add(New KeyValuePair(Of String, Object)(columnName, value))
        Return Me
    End Function

    Public Function [AND](ByVal columnName As String, ByVal value As Object) As Query
        Return AddWhere(columnName, value)
    End Function

    Public Function ExecuteReader() As IDataReader
        Return DataService.GetReader(BuildCommand())
    End Function

    ''' <summary>Runs the query and returns the number of rows it affected.</summary>
    Public Function Execute() As Integer
        Return DataService.ExecuteQuery(BuildCommand())
    End Function

    Private Function BuildCommand() As QueryCommand
        Dim sql As String = If(QueryType = QueryType.Delete, "DELETE", "SELECT *") & " FROM " & table.QualifiedName
        For i As Integer = 0 To conditions.Count - 1
            sql &= If(i = 0, " WHERE ", " AND ") & TableSchema.Quote(conditions(i).Key) & "=@w" & i
        Next
        Dim cmd As New QueryCommand(sql, table.Provider.Name)
        For i As Integer = 0 To conditions.Count - 1
            Dim column As TableSchema.TableColumn = table.Column(conditions(i).Key)
            cmd.AddParameter("@w" & i, If(column Is Nothing, conditions(i).Value, column.ToColumnType(conditions(i).Value)))
        Next
        Return cmd
    End Function
End Class

''' <summary>
''' The base of every record class. T is the record class itself; its schema is kept once per T.
''' Save inserts a new record and updates an old one, writing only the columns that were assigned.
''' </summary>
Public MustInherit Class ActiveRecord(Of T As {ActiveRecord(Of T), New})
    Private Shared registered As TableSchema.Table
    Private ReadOnly columnValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    Protected Shared Property BaseSchema As TableSchema.Table
        Get
            Return registered
        End Get
        Set(ByVal value As TableSchema.Table)
            registered = value
        End Set
    End Property

    Protected Shared ReadOnly Property IsSchemaInitialized As Boolean
        Get
            Return registered IsNot Nothing
        End Get
    End Property

    ''' <summary>The schema of T, built by constructing a T when none has been yet.</summary>
    Friend Shared Function SchemaOf() As TableSchema.Table
        If registered Is Nothing Then
            Dim builder As New T()
        End If
        Return registered
    End Function

    Public Property IsNew As Boolean

    Protected Sub MarkNew()
        IsNew = True
    End Sub

    Public Sub MarkOld()
        IsNew = False
    End Sub

    Protected Sub SetDefaults()
        For Each column As TableSchema.TableColumn In registered.Columns
            If column.DefaultSetting IsNot Nothing Then columnValues(column.ColumnName) = column.DefaultValue()
        Next
    End Sub

    Protected Sub ForceDefaults()
        SetDefaults()
    End Sub

    Protected Sub LoadByKey(ByVal keyID As Object)
        LoadByParam(registered.PrimaryKey.ColumnName, keyID)
    End Sub

    Protected Sub LoadByParam(ByVal columnName As String, ByVal value As Object)
        Using reader As IDataReader = New Query(registered).AddWhere(columnName, value).ExecuteReader()
            If reader.Read() Then
                LoadRow(reader)
                MarkOld()
            End If
        End Using
    End Sub

    ''' <summary>Takes the reader's columns that the schema names; a repeated name keeps its first value.</summary>
    Friend Sub LoadRow(ByVal record As IDataRecord)
        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For i As Integer = 0 To record.FieldCount - 1
            Dim column As TableSchema.TableColumn = registered.Column(record.GetName(i))
            If column IsNot Nothing AndAlso seen.Add(column.ColumnName) Then
                columnValues(column.ColumnName) = If(record.IsDBNull(i), Nothing, record.GetValue(i))
            End If
        Next
    End Sub

    Protected Function GetColumnValue(Of TV)(ByVal columnName As String) As TV
        Dim value As Object = Nothing
        If Not columnValues.TryGetValue(columnName, value) OrElse value Is Nothing Then Return Nothing
        Return DirectCast(TableSchema.ConvertTo(value, If(Nullable.GetUnderlyingType(GetType(TV)), GetType(TV))), TV)
    End Function

    Public Sub SetColumnValue(ByVal columnName As String, ByVal value As Object)
        columnValues(columnName) = value
    End Sub

    Public Function GetPrimaryKeyValue() As Object
        Return GetColumnValue(Of Object)(registered.PrimaryKey.ColumnName)
    End Function

    Public Sub Save()
        Save(String.Empty)
    End Sub

    ''' <summary>
    ''' Inserts a new record, leaving out auto-increment columns and reading the id back, or
    ''' updates the row that an old record's key columns name. No table keeps an audit column, so
    ''' the user name is not stored.
    ''' </summary>
    Public Sub Save(ByVal userName As String)
        Dim assigned As List(Of TableSchema.TableColumn) = registered.Columns.Where(
            Function(c) columnValues.ContainsKey(c.ColumnName) AndAlso If(IsNew, Not c.AutoIncrement, Not c.IsPrimaryKey)).ToList()
        Dim sql As String
        If IsNew Then
            sql = "INSERT INTO " & registered.QualifiedName & " (" & String.Join(",", assigned.Select(Function(c) TableSchema.Quote(c.ColumnName))) &
                ") VALUES (" & String.Join(",", assigned.Select(Function(c) "@" & c.ColumnName)) & ")"
        Else
            If assigned.Count = 0 Then Return
            Dim keys As IEnumerable(Of TableSchema.TableColumn) = registered.Columns.Where(Function(c) c.IsPrimaryKey)
            sql = "UPDATE " & registered.QualifiedName & " SET " & String.Join(",", assigned.Select(Function(c) TableSchema.Quote(c.ColumnName) & "=@" & c.ColumnName)) &
                " WHERE " & String.Join(" AND ", keys.Select(Function(c) TableSchema.Quote(c.ColumnName) & "=@" & c.ColumnName))
            assigned.AddRange(keys)
        End If
        Dim cmd As New QueryCommand(sql, registered.Provider.Name)
        For Each column As TableSchema.TableColumn In assigned
            Dim value As Object = Nothing
            columnValues.TryGetValue(column.ColumnName, value)
            cmd.AddParameter("@" & column.ColumnName, column.ToColumnType(value))
        Next
        Using connection As MySqlConnection = registered.Provider.OpenConnection()
            Using command As MySqlCommand = cmd.Build(connection, Nothing)
                command.ExecuteNonQuery()
                Dim identity As TableSchema.TableColumn = registered.Columns.FirstOrDefault(Function(c) c.AutoIncrement)
                If IsNew AndAlso identity IsNot Nothing Then columnValues(identity.ColumnName) = CInt(command.LastInsertedId)
            End Using
        End Using
        MarkOld()
    End Sub

    ''' <summary>Deletes the rows whose first key column equals keyID and returns how many there were.</summary>
    Public Shared Function Delete(ByVal keyID As Object) As Integer
        Dim schema As TableSchema.Table = SchemaOf()
        Return New Query(schema) With {.QueryType = QueryType.Delete}.AddWhere(schema.PrimaryKey.ColumnName, keyID).Execute()
    End Function

    ''' <summary>The same physical delete as Delete: no table has a column that marks a row deleted.</summary>
    Public Shared Function Destroy(ByVal keyID As Object) As Integer
        Return Delete(keyID)
    End Function

    ''' <summary>The record whose first key column equals keyID, or Nothing when there is none.</summary>
    Public Shared Function FetchByID(ByVal keyID As Object) As T
        Dim item As New T()
        item.LoadByKey(keyID)
        Return If(item.IsNew, Nothing, item)
    End Function
End Class

''' <summary>
''' The base of every record collection: a list of TItem, filled by Where(...).Load() or from a reader.
''' </summary>
Public MustInherit Class ActiveList(Of TItem As {ActiveRecord(Of TItem), New}, TList As ActiveList(Of TItem, TList))
    Inherits List(Of TItem)
    Private filter As Query

    Public Function Where(ByVal columnName As String, ByVal value As Object) As TList
        filter = If(filter, New Query(ActiveRecord(Of TItem).SchemaOf())).AddWhere(columnName, value)
        Return DirectCast(CObj(Me), TList)
    End Function

    ''' <summary>Runs a fresh query, filtered by Where when it was called, and adds the rows it finds.</summary>
    Public Function Load() As TList
        LoadAndCloseReader(If(filter, New Query(ActiveRecord(Of TItem).SchemaOf())).ExecuteReader())
        Return DirectCast(CObj(Me), TList)
    End Function

    ''' <summary>Adds one record per row, columns matched by name, and closes the reader.</summary>
    Public Sub LoadAndCloseReader(ByVal reader As IDataReader)
        Try
            While reader.Read()
                Dim item As New TItem()
                item.LoadRow(reader)
                item.MarkOld()
                Add(item)
            End While
        Finally
            reader.Close()
        End Try
    End Sub
End Class
