Imports InstallerAction

''' <summary>Runs against the SQL Server stand-in that the test command starts.</summary>
Public Class DatabaseActionTests
    ''' <summary>
    ''' "master" appears only once in this string, so Replace("master", name) below swaps just the
    ''' initial catalog.
    ''' </summary>
    Public Const Master As String = "data source=(local);user id=sa;password=;initial catalog=master"

    <Fact> Public Sub AddDatabaseCreatesTheSchemaAndProceduresAndRemoveDatabaseDropsIt()
        ' An 8-character GUID suffix keeps the database name unique for each run.
        Dim name As String = "installer_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        FormRunner.Run(Sub(runner)
                           Dim action As New DatabaseAction(New SqlConnection(Master))
                           Assert.False(action.DatabaseExists(name))
                           action.AddDatabase(name)
                           Assert.True(action.DatabaseExists(name))
                           ' Opening the new database checks that AddDatabase created the stored
                           ' procedures and seeded an admin account, not only an empty database.
                           Using connection As New SqlConnection(Master.Replace("master", name))
                               connection.Open()
                               ' Logging in as admin with password "password" must return one row
                               ' flagged as administrator.
                               Dim login As New SqlCommand("gb_AccountSelectByLogin", connection) With {.CommandType = CommandType.StoredProcedure}
                               login.Parameters.AddWithValue("@name", "admin")
                               login.Parameters.AddWithValue("@password", "password")
                               Using reader As SqlDataReader = login.ExecuteReader()
                                   Assert.True(reader.Read())
                                   Assert.Equal("00000000-0000-0000-0000-000000000000", reader("account_guid"))
                                   Assert.True(CBool(reader("is_admin")))
                               End Using
                           End Using
                           action.RemoveDatabase(name)
                           Assert.False(action.DatabaseExists(name))
                           ' Create and drop must both run without showing any message box.
                           Assert.Empty(runner.Messages)
                       End Sub)
    End Sub
End Class
