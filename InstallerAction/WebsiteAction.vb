Imports System.Diagnostics
Imports Microsoft.Win32
Imports System.IO
Imports System.Reflection

''' <summary>
''' Manages IIS websites by running VBScript files embedded as resources, plus adsutil.vbs, through
''' cscript.exe.
''' </summary>
Public Class WebsiteAction

    ''' <summary>
    ''' Writes the embedded script to the temp folder under a fixed name, replacing any older copy,
    ''' and returns that path; callers delete it after running it.
    ''' </summary>
    Private Function ExpandScript(ByVal scriptName As String) As String
        Dim scriptPath As String = Path.GetTempPath() & scriptName & ".vbs"
        Dim vbsScript As String = GetScript(scriptName)
        If File.Exists(scriptPath) Then
            File.Delete(scriptPath)
        End If
        Dim writer As StreamWriter = File.CreateText(scriptPath)
        writer.Write(vbsScript)
        writer.Close()
        Return scriptPath
    End Function

    ''' <summary>
    ''' Reads "&lt;assembly name&gt;.&lt;scriptName&gt;.vbs" from the resources, with the same
    ''' underscore rule for a leading digit as DatabaseAction uses.
    ''' </summary>
    Private Function GetScript(ByVal scriptName As String) As String
        Dim asm As Assembly = Assembly.GetExecutingAssembly
        Dim assemblyName As String = asm.GetName().Name()
        If IsNumeric(assemblyName.Substring(0, 1)) Then
            assemblyName = "_" & assemblyName
        End If
        If Not scriptName.StartsWith(assemblyName) Then
            scriptName = assemblyName + "." + scriptName
        End If
        Dim vbsStream As Stream = asm.GetManifestResourceStream(scriptName & ".vbs")
        Dim reader As StreamReader = New StreamReader(vbsStream)
        Dim vbsContents As String = reader.ReadToEnd
        reader.Close()
        Return vbsContents
    End Function

    ''' <summary>
    ''' Removes every double quote, since one inside a value would end the quoted command-line
    ''' argument it is placed in.
    ''' </summary>
    Private Function StripQuotes(ByVal value As String) As String
        Return Replace(value, """", "")
    End Function

    ''' <summary>
    ''' The instance lookup finds the new site only because RunScript waits for MakeWebsite to
    ''' finish before returning.
    ''' </summary>
    Public Sub AddWebsite(ByVal name As String, ByVal port As String, ByVal path As String)
        Dim scriptPath As String = ExpandScript("MakeWebsite")
        ' A trailing backslash before the closing quote would escape it on the command line.
        RunScript("""" & scriptPath & """ -r """ & StripQuotes(path).TrimEnd("\"c) & """ -t """ & StripQuotes(name) & """ -o """ & StripQuotes(port) & """")
        File.Delete(scriptPath)
        'Run the script to add Anonymous access
        Dim GlobalScriptPath As String = GlobalScriptFolder()
        Dim siteInstance As Integer = GetSiteInstance(name)
        RunScript(GlobalScriptPath & "adsutil.vbs set w3svc/" & siteInstance & "/root/accessflags ""517"" ")

    End Sub

    Public Sub RemoveWebsite(ByVal name As String)
        Dim siteInstance As Integer = GetSiteInstance(name)
        Try
            If siteInstance <> -1 Then
                Dim scriptPath As String = ExpandScript("DeleteWebsite")
                RunScript("""" & scriptPath & """ " & siteInstance)
                File.Delete(scriptPath)
            End If
        Catch ex As Exception
            MsgBox("Website removal failed. The uninstall will continue.")
        End Try
    End Sub

    ''' <summary>
    ''' Makes name a virtual directory under site 1's root and sets its path, application root,
    ''' friendly name and isolation, one adsutil.vbs call per setting.
    ''' </summary>
    Private Sub CreateVDir(ByVal name As String, ByVal port As String, ByVal path As String)
        Dim GlobalScriptPath As String = GlobalScriptFolder()
        name = StripQuotes(name)
        path = StripQuotes(path)

        RunScript(GlobalScriptPath & "adsutil.vbs create_Vdir w3svc/1/root/" & name & "")
        RunScript(GlobalScriptPath & "adsutil.vbs set w3svc/1/root/" & name & "/path """ & path & """")
        RunScript(GlobalScriptPath & "adsutil.vbs set w3svc/1/root/" & name & "/AppRoot ""/LM/W3SVC/1/Root/" & name & """")
        RunScript(GlobalScriptPath & "adsutil.vbs set w3svc/1/root/" & name & "/AppFriendlyName """ & name & """")
        RunScript(GlobalScriptPath & "adsutil.vbs set w3svc/1/root/" & name & "/AppIsolated 1")
    End Sub

    ''' <summary>
    ''' Derives the AdminScripts folder from IIS's PathWWWRoot registry value, e.g.
    ''' C:\Inetpub\wwwroot becomes c:\inetpub\AdminScripts\. If a key along the chain is absent,
    ''' OpenSubKey returns Nothing and the next call throws.
    ''' </summary>
    Private Function GlobalScriptFolder() As String
        Dim InetpubRoot As String = CStr(Registry.LocalMachine.OpenSubKey("SOFTWARE").OpenSubKey("Microsoft").OpenSubKey("INetStp").GetValue("PathWWWRoot"))
        Dim GlobalScriptPath As String = InetpubRoot.ToLower.Replace("wwwroot", "") & "AdminScripts\"
        Return GlobalScriptPath
    End Function

    Private Sub RunScript(ByVal arguments As String)
        Dim psi As New ProcessStartInfo
        psi.FileName = "cscript.exe"
        psi.Arguments = arguments
        psi.CreateNoWindow = True
        psi.WindowStyle = ProcessWindowStyle.Hidden
        Process.Start(psi).WaitForExit()
        ' Needed to make sure new instance ends before adding
        ' or the first website removal fails.
    End Sub

    ''' <summary>
    ''' Returns site name mapped to instance number, both as text, parsed from the ListWebsite
    ''' script's output. A batch file redirects cscript into a log; the wait is capped at 10 seconds
    ''' before the log is read. Errors are shown and the table built so far is returned; the temp
    ''' files are deleted either way.
    ''' </summary>
    Private Function GetWebsiteList() As Hashtable
        Dim batPath As String = ""
        Dim logPath As String = ""
        Dim sites As Hashtable = New Hashtable
        Dim reader As StreamReader = Nothing
        Try
            Dim listScriptPath As String = ExpandScript("ListWebsite")
            batPath = BuildBatFile(listScriptPath)
            ' Set before the start, so the Finally block deletes a real path even when the start fails.
            logPath = batPath.Replace(".bat", ".log")

            Dim psi As New ProcessStartInfo
            psi.FileName = batPath
            psi.CreateNoWindow = False
            psi.WindowStyle = ProcessWindowStyle.Hidden
            Process.Start(psi).WaitForExit(10000)
            reader = File.OpenText(logPath)
            Dim line As String = reader.ReadLine
            Dim pair As String()
            While Not line Is Nothing
                If line.StartsWith("WWW Site:") Then
                    line = line.Replace("WWW Site:", "")
                    ' Split at the first hyphen only, so a site name may hold hyphens.
                    pair = line.Split("-".ToCharArray, 2)
                    ' E.g. "WWW Site: 3 - My-Site" gives key "My-Site" and value "3"; a name seen
                    ' again keeps its first instance.
                    If pair.Length = 2 AndAlso Not sites.Contains(pair(1).Trim) Then
                        sites.Add(pair(1).Trim, pair(0).Trim)
                    End If
                End If
                line = reader.ReadLine
            End While
        Catch ex As Exception
            MsgBox(ex.ToString)
        Finally
            If Not reader Is Nothing Then reader.Close()
            File.Delete(batPath)
            File.Delete(logPath)
        End Try
        Return sites
    End Function
    ''' <summary>
    ''' Compares names without regard to case and returns the first match, or -1; each call runs the
    ''' listing script again.
    ''' </summary>
    Public Function GetSiteInstance(ByVal name As String) As Integer
        Dim sites As Hashtable = GetWebsiteList()
        For Each s As String In sites.Keys
            If s.ToLower = name.ToLower Then
                Return CInt(sites.Item(s))
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' GetTempFileName creates an empty .tmp file, which is deleted and renamed, e.g. tmp1A.tmp
    ''' gives tmp1A.bat and tmp1A.log. The batch appends with &gt;&gt;, so an old log is removed
    ''' first.
    ''' </summary>
    Private Function BuildBatFile(ByVal scriptFile As String) As String
        Dim batFile As String = System.IO.Path.GetTempFileName
        File.Delete(batFile)
        batFile = batFile.Replace(".tmp", ".bat")
        Dim logFile As String = batFile.Replace(".bat", ".log")
        If File.Exists(logFile) Then
            File.Delete(logFile)
        End If
        Dim expr As String = "cscript.exe """ & scriptFile & """ >> """ & logFile & """"
        Dim writer As StreamWriter = File.CreateText(batFile)
        writer.Write(expr)
        writer.Close()
        Return batFile
    End Function


End Class
