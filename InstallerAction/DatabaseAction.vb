Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.Text

''' <summary>
''' Runs SQL on the caller's connection to check for, create and drop a database. Every method opens
''' the connection itself and closes it in a Finally block, so it must be closed whenever one of
''' them is called.
''' </summary>
Public Class DatabaseAction
    Sub New(ByVal sqlConnection As SqlClient.SqlConnection)
        _sqlConnection = sqlConnection
    End Sub

    Private _sqlConnection As SqlClient.SqlConnection
    Private ReadOnly Property SqlConnection() As SqlClient.SqlConnection
        Get
            Return _sqlConnection
        End Get
    End Property

    ''' <summary>
    ''' Returns an embedded SQL script as one batch. The resource name gets the assembly-name
    ''' prefix, with an underscore added when that name starts with a digit. The first skipLines
    ''' lines are skipped; lines that are exactly "go" in any case, lines holding CREATE DATABASE
    ''' and lines starting with "--" are dropped, since go is not T-SQL and AddDatabase creates the
    ''' database itself.
    ''' </summary>
    Private Function GetSql(ByVal name As String, ByVal skipLines As Integer) As String
        Dim result As String

        Try
            'Read the embedded SQL script
            Dim asm As Assembly = Assembly.GetExecutingAssembly

            Dim assemblyName As String = asm.GetName().Name()
            If IsNumeric(assemblyName.Substring(0, 1)) Then
                assemblyName = "_" & assemblyName
            End If
            If Not name.StartsWith(assemblyName) Then
                name = assemblyName + "." + name
            End If

            Dim sqlStream As Stream = asm.GetManifestResourceStream(name)
            Dim reader As StreamReader = New StreamReader(sqlStream)
            Dim line As String
            Dim lineCount As Integer = 0
            Dim sb As StringBuilder = New StringBuilder
            line = reader.ReadLine
            While Not line Is Nothing
                If lineCount >= skipLines Then
                    If line.ToLower <> "go" AndAlso line.ToUpper.IndexOf("CREATE DATABASE") = -1 AndAlso Not line.StartsWith("--") Then
                        sb.Append(line & vbCrLf)
                    End If
                End If
                line = reader.ReadLine()
                lineCount += 1
            End While
            reader.Close()

            result = sb.ToString

        Catch ex As Exception
            MsgBox("In GetSQL: " & ex.Message)
            Throw ex
        End Try

        ' Return the results
        GetSql = result
    End Function

    ''' <summary>
    ''' Splits an embedded script into batches at each line that is exactly "go" in any case; go
    ''' lines are dropped and comment lines kept, so "a, go, b" gives the batches "a" and "b".
    ''' </summary>
    Private Function GetSqlArray(ByVal name As String) As ArrayList
        Dim sql As ArrayList
        Try
            sql = New ArrayList  ' To hold strings
            'Read the embedded SQL script
            Dim asm As Assembly = Assembly.GetExecutingAssembly
            Dim assemblyName As String = asm.GetName().Name()
            If IsNumeric(assemblyName.Substring(0, 1)) Then
                assemblyName = "_" & assemblyName
            End If
            If Not name.StartsWith(assemblyName) Then
                name = assemblyName + "." + name
            End If
            Dim SqlStream As Stream = asm.GetManifestResourceStream(name)
            Dim reader As StreamReader = New StreamReader(SqlStream)
            Dim line As String
            Dim lineCount As Integer = 0
            line = reader.ReadLine
            Dim sb As StringBuilder = New StringBuilder

            While Not line Is Nothing
                If line.ToLower = "go" Then
                    sql.Add(sb.ToString)
                    sb = New StringBuilder
                Else
                    sb.Append(line & vbCrLf)
                End If
                line = reader.ReadLine()
                lineCount += 1
            End While
            reader.Close()
            ' The last batch needs no go line after it.
            If sb.ToString.Trim <> "" Then sql.Add(sb.ToString)

        Catch ex As Exception
            MsgBox("In GetSQL: " & ex.Message)
            Throw ex
        End Try

        ' Return the results
        GetSqlArray = sql

    End Function

    ''' <summary>
    ''' Runs the whole text as one command; ChangeDatabase moves off master, the connection's
    ''' initial catalog.
    ''' </summary>
    Private Sub ExecuteSql(ByVal DatabaseName As String, ByVal Sql As String)
        Dim SqlCmd As New SqlCommand(Sql, SqlConnection)
        SqlCmd.Connection.Open()
        Try
            SqlCmd.Connection.ChangeDatabase(DatabaseName)
            SqlCmd.ExecuteNonQuery()
        Finally
            SqlCmd.Connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Sends every line as its own command, so each statement must fit on one line and needs no go
    ''' separator.
    ''' </summary>
    Private Sub ExecuteTSql(ByVal DatabaseName As String, ByVal TSql As String)
        Try
            Dim SqlCmd As SqlCommand
            Dim sr As New StringReader(TSql)
            Dim Sql As String
            ' Well that's fun. Basically when I was using exec on one line it was barfing
            ' on the 'go' command with this error
            ' "Incorrect syntax near 'name'". A simple solution is to make sure the command is in its 
            ' on batch so it doesn't need a go command... just an exec on every line
            Sql = sr.ReadLine
            Try
                SqlConnection.Open()

                While Not Sql Is Nothing
                    SqlCmd = New SqlCommand(Sql, SqlConnection)
                    SqlCmd.CommandType = CommandType.Text
                    SqlCmd.Connection.ChangeDatabase(DatabaseName)
                    SqlCmd.ExecuteNonQuery()
                    Sql = sr.ReadLine
                End While
            Finally
                SqlConnection.Close()
            End Try
        Catch ex As Exception
            MsgBox("In exception handler: " & ex.Message)
            Throw ex

        End Try
    End Sub

    ''' <summary>
    ''' Runs each batch of every embedded resource whose name contains ".gb_", opening and closing
    ''' the connection around each batch so a failure still leaves it closed.
    ''' </summary>
    Private Sub ExecuteStoredProcedures(ByVal DatabaseName As String)
        Try
            Dim asm As Assembly = Assembly.GetExecutingAssembly
            Dim names As Array = asm.GetManifestResourceNames()
            Dim name As String
            Dim arr As ArrayList
            For Each name In names
                If name.IndexOf(".gb_") <> -1 Then
                    arr = GetSqlArray(name)
                    Dim sp As String
                    For Each sp In arr
                        Try
                            SqlConnection.Open()
                            Dim SqlCmd As SqlCommand = _
                                New SqlClient.SqlCommand(sp, SqlConnection)
                            SqlCmd.CommandType = CommandType.Text
                            SqlCmd.Connection.ChangeDatabase(DatabaseName)
                            SqlCmd.ExecuteNonQuery()
                        Finally
                            SqlConnection.Close()
                        End Try
                    Next
                End If
            Next
        Catch ex As Exception
            MsgBox("In exception handler: " & ex.Message)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Bracket-quotes a name for CREATE and DROP, doubling any "]", so a]b becomes [a]]b].
    ''' </summary>
    Private Function QuoteName(ByVal name As String) As String
        Return "[" & Replace(name, "]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Looks the name up in master's sysdatabases through a parameter; the query returns 1 or 0,
    ''' which CBool turns into the result.
    ''' </summary>
    Public Function DatabaseExists(ByVal dbName As String) As Boolean
        Dim exists As Boolean = False
        Dim sql As String
        sql = "if exists(select * from sysdatabases where name = @name) select 1 else select 0"
        SqlConnection.Open()
        Try
            Dim SqlCmd As SqlCommand = New SqlClient.SqlCommand(sql, SqlConnection)
            SqlCmd.CommandType = CommandType.Text
            SqlCmd.Parameters.AddWithValue("@name", dbName & "")
            SqlCmd.Connection.ChangeDatabase("master")
            exists = CBool(SqlCmd.ExecuteScalar)
        Finally
            SqlConnection.Close()
        End Try
        Return exists
    End Function
    ''' <summary>
    ''' Creates the database in master, runs CreateSchema.sql in it, then the stored-procedure
    ''' resources; a failure is shown and rethrown, and the later steps do not run.
    ''' </summary>
    Public Sub AddDatabase(ByVal dbName As String)
        Try

            ExecuteSql("master", "CREATE DATABASE " & QuoteName(dbName))
            Dim ddl As String = GetSql("CreateSchema.sql", 0)
            ' The script names its database with a fixed name; every occurrence is replaced so its
            ' statements target the new database.
            ddl = ddl.Replace("DormevoNorthwind", dbName)
            ExecuteSql(dbName, ddl)
            ExecuteStoredProcedures(dbName)
        Catch ex As Exception
            MsgBox("In exception handler: " & ex.Message)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Failures are only reported, so uninstall goes on when the drop fails.
    ''' </summary>
    Public Sub RemoveDatabase(ByVal dbName As String)
        Try
            ExecuteSql("master", "DROP DATABASE " & QuoteName(dbName))
        Catch ex As Exception
            MsgBox("Database removal failed. The uninstall will continue.")
        End Try

    End Sub


End Class
