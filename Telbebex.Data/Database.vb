Imports System.Data.Common
Imports System.Data.OracleClient
Imports System.Data.SqlClient
Imports System.Text
Imports MySqlConnector

''' <summary>
''' Data layer over one database. SQL comes with ? placeholders, filled in order from the values.
''' </summary>
Public Class Database
    ''' <summary>
    ''' The constructor picks both the provider factory and the connection string format from this
    ''' value. Any value other than MSSQL or MySQL falls to the Oracle branch.
    ''' </summary>
    Public Enum DatabaseTypes
        MSSQL
        MySQL
        Oracle
    End Enum

    ''' <summary>
    ''' Set once by the constructor. Every query opens a fresh connection from this factory and
    ''' string, so no connection is held between calls.
    ''' </summary>
    Private ReadOnly m_type As DatabaseTypes
    Private ReadOnly m_factory As DbProviderFactory
    Private ReadOnly m_connectionString As String

    Public Sub New(ByVal server As String, ByVal user As String, ByVal password As String, ByVal databaseName As String, ByVal type As DatabaseTypes)
        Me.New(server, user, password, databaseName, type, "")
    End Sub

    ''' <summary>
    ''' This overload uses oracleSid only in the Oracle branch. The five-argument overload passes an
    ''' empty SID.
    ''' </summary>
    Public Sub New(ByVal server As String, ByVal user As String, ByVal password As String, ByVal databaseName As String, ByVal type As DatabaseTypes, ByVal oracleSid As String)
        m_type = type
        Select Case type
            Case DatabaseTypes.MSSQL
                m_factory = SqlClientFactory.Instance
                m_connectionString = String.Format("Data Source={0};Initial Catalog={1};User ID={2};Password={3}", server, databaseName, user, password)
            Case DatabaseTypes.MySQL
                m_factory = MySqlConnectorFactory.Instance
                m_connectionString = String.Format("Server={0};Database={1};Uid={2};Pwd={3};CharSet=utf8mb4", server, databaseName, user, password)
            Case Else
                m_factory = OracleClientFactory.Instance
                ' The Oracle string uses server as the TCP host and oracleSid as the SID, with the
                ' port fixed at 1521. databaseName is not used here.
                m_connectionString = String.Format("Data Source=(DESCRIPTION=(ADDRESS=(PROTOCOL=TCP)(HOST={0})(PORT=1521))(CONNECT_DATA=(SID={1})));User ID={2};Password={3}", server, oracleSid, user, password)
        End Select
    End Sub

    ''' <summary>
    ''' The whole check is opening a connection and disposing it at once. Any exception, such as a
    ''' rejected password, becomes False.
    ''' </summary>
    Public Function TestConnection() As Boolean
        Try
            Using conn As DbConnection = Open()
                Return True
            End Using
        Catch
            Return False
        End Try
    End Function

    Public Function ExecuteDataset(ByVal sql As String, ByVal ParamArray values() As Object) As DataSet
        Dim ds As New DataSet()
        ' The connection and the command are both disposed when the block ends, so the DataSet
        ' returned is detached from the server.
        Using conn As DbConnection = Open(), cmd As DbCommand = CreateCommand(conn, sql, values)
            Dim adapter As DbDataAdapter = m_factory.CreateDataAdapter()
            adapter.SelectCommand = cmd
            adapter.Fill(ds)
        End Using
        Return ds
    End Function

    Public Function ExecuteScalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Using conn As DbConnection = Open(), cmd As DbCommand = CreateCommand(conn, sql, values)
            ' Returns the first column of the first row, or Nothing when the query yields no rows.
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Function ExecuteNonQuery(ByVal sql As String, ByVal ParamArray values() As Object) As Integer
        Using conn As DbConnection = Open(), cmd As DbCommand = CreateCommand(conn, sql, values)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' The caller owns the open connection returned here and must dispose it. A failure to open
    ''' propagates to the caller.
    ''' </summary>
    Private Function Open() As DbConnection
        Dim conn As DbConnection = m_factory.CreateConnection()
        conn.ConnectionString = m_connectionString
        conn.Open()
        Return conn
    End Function

    ''' <summary>
    ''' Turns each ? outside quotes into the provider's named parameter, and for MySQL the two
    ''' T-SQL forms of today's date and of now into MySQL's own.
    ''' </summary>
    Private Function CreateCommand(ByVal conn As DbConnection, ByVal sql As String, ByVal values() As Object) As DbCommand
        Dim cmd As DbCommand = conn.CreateCommand()
        ' Parameters are numbered from 0: the first ? becomes @p0 (:p0 on Oracle), the second @p1,
        ' and so on.
        Dim prefix As String = If(m_type = DatabaseTypes.Oracle, ":p", "@p")
        Dim text As New StringBuilder()
        Dim inQuotes As Boolean = False
        Dim index As Integer = 0

        If m_type = DatabaseTypes.MySQL Then
            ' The longer CAST form is replaced first. Replacing GETDATE() first would leave
            ' CAST(FLOOR(CAST(NOW() AS FLOAT)) AS DATETIME), which no longer matches.
            sql = sql.Replace("CAST(FLOOR(CAST(GETDATE() AS FLOAT)) AS DATETIME)", "CURDATE()").Replace("GETDATE()", "NOW()")
        End If
        For Each c As Char In sql
            ' Each apostrophe flips the quote state, so a doubled '' inside a literal flips twice
            ' and leaves the state unchanged.
            If c = "'"c Then inQuotes = Not inQuotes
            ' Extra ? marks beyond the supplied values stay literal, and surplus values are
            ' ignored. For example, a = ? AND b = '?' with the single value 5 becomes a = @p0 AND
            ' b = '?', with @p0 bound to 5.
            If c = "?"c AndAlso Not inQuotes AndAlso values IsNot Nothing AndAlso index < values.Length Then
                Dim param As DbParameter = cmd.CreateParameter()
                param.ParameterName = prefix & index
                ' A Nothing value is sent as DBNull, so the provider receives SQL NULL.
                param.Value = If(values(index), DBNull.Value)
                cmd.Parameters.Add(param)
                text.Append(param.ParameterName)
                index += 1
            Else
                text.Append(c)
            End If
        Next
        cmd.CommandText = text.ToString()
        Return cmd
    End Function
End Class
