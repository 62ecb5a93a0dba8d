Imports System.ComponentModel
Imports System.Configuration
Imports System.Configuration.Install
Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Timers

''' <summary>
''' Installer custom action that creates a database and an IIS website from Context.Parameters,
''' records what it made in install.config, and on uninstall reads that file back to remove them;
''' RunInstaller(True) marks the class for installation tools to pick up.
''' </summary>
<RunInstaller(True)> Public Class DBCustomAction
    Inherits System.Configuration.Install.Installer

#Region " Component Designer generated code "


    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Installer overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Shared by install and uninstall: SetupConnection replaces its designer connection string
    ''' with the given login, and each DatabaseAction is built around this same object.
    ''' </summary>
    Friend WithEvents SqlConnection1 As SqlClient.SqlConnection

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.SqlConnection1 = New System.Data.SqlClient.SqlConnection
        '
        'SqlConnection1
        '
        Me.SqlConnection1.ConnectionString = "workstation id=(local);packet size=4096;user id=sa;data source=(local);persist s" & _
        "ecurity info=False;initial catalog=master"

    End Sub

#End Region
    ''' <summary>
    ''' Returns the running assembly's folder with a trailing backslash, e.g. C:\Site\bin\X.dll
    ''' gives C:\Site\bin\; on any exception it logs to the event log under the assembly's full name
    ''' and returns Nothing.
    ''' </summary>
    Public Function AppPath() As String
        Try

            Dim appDir As String = Assembly.GetExecutingAssembly.Location
            appDir = New System.IO.DirectoryInfo(appDir).Parent.FullName

            If Not appDir.EndsWith("\") Then
                appDir += "\"
            End If

            Return appDir

        Catch ex As Exception
            EventLog.WriteEntry(Assembly.GetExecutingAssembly.FullName, ex.ToString)
        End Try
    End Function

    Private Sub CreateSampleXML(ByVal port As String)
        ' Create the sample XML file.
        Dim portSuffix As String
        If port <> "80" Then
            portSuffix = ":" & port
        End If

        Dim writer As StreamWriter = File.CreateText(SitePath & "bin\connection.xml")
        writer.WriteLine("<?xml version=""1.0""?>")
        writer.WriteLine("<configuration>")
        writer.WriteLine("  <url>http://localhost" & portSuffix & "/EnterpriseServices.asmx</url>")
        writer.WriteLine("  <accountid>")
        writer.WriteLine("  </accountid>")
        writer.WriteLine("</configuration>")
        writer.Close()
    End Sub

    ''' <summary>
    ''' The installer's assemblypath points into bin\, so the parent of its directory is the site
    ''' root, e.g. C:\Site\bin\X.dll gives C:\Site\. Uninstall relies on getting the same folder to
    ''' find install.config and connection.xml.
    ''' </summary>
    Private ReadOnly Property SitePath() As String
        Get
            ' Get the full path of the assembly.
            Dim path As String = Context.Parameters("assemblypath")
            Dim assemblyFile As FileInfo = New FileInfo(path)

            ' Get the parent of bin\.
            path = assemblyFile.Directory.Parent.FullName
            If Not path.EndsWith("\") Then
                path += "\"
            End If

            Return path
        End Get
    End Property
    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
        MyBase.Install(stateSaver)
        ' Appending "" turns a missing parameter (Nothing) into an empty string, so the blank
        ' checks below catch it.
        Dim dbName As String = CStr(Context.Parameters("dbname")) & ""
        Dim sitename As String = CStr(Context.Parameters("sitename")) & ""
        Dim siteport As String = CStr(Context.Parameters("siteport")) & ""
        Dim installConfig As String
        Dim login As String = CStr(Context.Parameters("login")) & ""
        Dim password As String = CStr(Context.Parameters("password")) & ""

        ' The login must be on the connection before DatabaseAction receives it, since
        ' DatabaseAction opens this same object.
        SetupConnection(login, password)
        Dim da As DatabaseAction = New DatabaseAction(SqlConnection1)
        Dim wa As WebsiteAction = New WebsiteAction

        ' Every check runs before the database or the site is created, so a blank value or an
        ' existing name aborts with neither made.
        If dbName = "" Then
            Throw New ApplicationException("The database name cannot be blank! Operation aborted!")
        End If
        If sitename = "" Then
            Throw New ApplicationException("The website name cannot be blank! Operation aborted!")
        End If
        If siteport = "" Then
            Throw New ApplicationException("The website port cannot be blank! Operation aborted!")
        End If
        If SitePath = "" Then
            Throw New ApplicationException("The website path cannot be blank! Operation aborted!")
        End If
        If da.DatabaseExists(dbName) Then
            Throw New ApplicationException("The database already exists. Operation aborted!")
        End If
        If wa.GetSiteInstance(sitename) <> -1 Then
            Throw New ApplicationException("The website already exists. Operation aborted!")
        End If

        ' Database, then website, then connection.xml; an exception stops the later steps and
        ' leaves the earlier ones in place.
        If dbName <> "" Then
            da.AddDatabase(dbName)
        End If
        If sitename <> "" AndAlso siteport <> "" Then
            wa.AddWebsite(sitename, siteport, SitePath)
        End If
        CreateSampleXML(siteport)

        'Save the parameter information for uninstall
        installConfig = SitePath & "install.config"
        If File.Exists(installConfig) Then
            File.Delete(installConfig)
        End If
        ' Four lines in a fixed order, each hex-encoded by EncryptString; Uninstall reads them
        ' back by line position, so order and the valueN= prefixes must match it.
        Dim writer As StreamWriter = File.CreateText(SitePath & "install.config")
        writer.WriteLine("value1=" & EncryptString(dbName))
        writer.WriteLine("value2=" & EncryptString(sitename))
        writer.WriteLine("value3=" & EncryptString(login))
        writer.WriteLine("value4=" & EncryptString(password))
        writer.Close()
    End Sub

    Public Overrides Sub Uninstall(ByVal savedState As System.Collections.IDictionary)
        MyBase.Uninstall(savedState)
        Dim dbName As String
        Dim installPath As String = SitePath & "install.config"
        Dim sitename As String
        'username/pwd for deleting db/removing website
        Dim dbUser As String
        Dim dbPwd As String
        ' Without the file all four values stay Nothing, which VB compares as equal to an empty
        ' string.
        If File.Exists(installPath) Then
            Dim reader As StreamReader = File.OpenText(SitePath & "install.config")
            dbName = DecryptString(reader.ReadLine.Replace("value1=", ""))
            sitename = DecryptString(reader.ReadLine.Replace("value2=", ""))
            dbUser = DecryptString(reader.ReadLine.Replace("value3=", ""))
            dbPwd = DecryptString(reader.ReadLine.Replace("value4=", ""))
            reader.Close()
        End If
        ' Without install.config no database or website is on record, so only the files are removed.
        If dbName = "" AndAlso File.Exists(installPath) Then
            Throw New ApplicationException("The database name cannot be blank! Operation aborted!")
        End If
        If sitename = "" AndAlso File.Exists(installPath) Then
            Throw New ApplicationException("The website name cannot be blank! Operation aborted!")
        End If
        If System.IO.File.Exists(installPath) Then
            System.IO.File.Delete(installPath)
        End If
        If System.IO.File.Exists(SitePath & "bin\connection.xml") Then
            System.IO.File.Delete(SitePath & "bin\connection.xml")
        End If

        ' The saved login, not the uninstall parameters, is used to drop the database and remove
        ' the site, and only after a Yes answer.
        If dbName <> "" AndAlso MsgBox("Do you wish to remove the database '" & dbName & "' and the website '" & sitename & "'?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Delete?") = MsgBoxResult.Yes Then
            'To remove db/ website the u/name and pwd must be used
            SetupConnection(dbUser, dbPwd)
            Dim da As DatabaseAction = New DatabaseAction(SqlConnection1)
            Dim wa As WebsiteAction = New WebsiteAction
            da.RemoveDatabase(dbName)
            wa.RemoveWebsite(sitename)
        End If
    End Sub

    ''' <summary>
    ''' Builds a SQL authentication connection string for master on the local server; the builder
    ''' escapes special characters in the login and password.
    ''' </summary>
    Private Sub SetupConnection(ByVal login As String, ByVal password As String)
        ' The designer doesn't support expressions, and there's no way to get 
        ' at the sql connection via context.Parameters
        Dim builder As New SqlConnectionStringBuilder
        builder.WorkstationID = "(local)"
        builder.PacketSize = 4096
        builder.UserID = login & ""
        builder.Password = password & ""
        builder.DataSource = "(local)"
        builder.PersistSecurityInfo = False
        builder.InitialCatalog = "master"
        SqlConnection1.ConnectionString = builder.ConnectionString

    End Sub

    ''' <summary>
    ''' XORs each character code with 163 and writes it as two hex digits, e.g. 'A' is &amp;H41, and
    ''' &amp;H41 Xor &amp;HA3 gives &amp;HE2, written "E2". Hex drops leading zeros, so one-digit
    ''' results are padded; DecryptString depends on every character taking exactly two digits.
    ''' </summary>
    Private Function EncryptString(ByVal text As String) As String
        Dim sb As New StringBuilder
        Dim str As String
        For Each c As Char In text
            Dim i As Integer = Asc(c)
            i = i Xor 163
            str = Hex(i)
            If str.Length = 1 Then str = "0" & str
            sb.Append(str)
        Next
        EncryptString = sb.ToString
    End Function

    ''' <summary>
    ''' Reverses EncryptString two hex digits at a time: "E2" is 226, and 226 Xor 163 gives 65, 'A'.
    ''' An empty string gives an empty result because the loop bound is -1.
    ''' </summary>
    Private Function DecryptString(ByVal text As String) As String
        Dim sb As New StringBuilder
        For i As Integer = 0 To text.Length / 2 - 1
            Dim s As String = text.Substring(i * 2, 2)
            Dim val As Integer = Convert.ToInt32(s, 16)
            val = val Xor 163
            sb.Append(Chr(val))
        Next i
        DecryptString = sb.ToString
    End Function
End Class
