' Edits a server's configuration: it reads an encrypted XML file from the install folder named in
' the registry, shows the database connection settings and the list of client machines, and writes
' them back encrypted on OK. A key file, decrypted and matched against this machine's processor
' ID, decides whether the machine list is usable, how many clients may be listed and which server
' accounts get saved. Load runs in a fixed order: check the install path, read the key, load the
' config, refresh labels and input states, then apply command-line arguments, which can save and
' close the form with no user input. EnableLicensedMachines sets TotalClientLicenses, IsValidKey
' and Accounts, and SaveFile and UpdateMachineLicenseText read them.
Imports System.IO
Imports Dormevo.Utility
Imports Dormevo.Utility.Encryption
Imports Dormevo.Utility.Management
Imports System.Xml
Imports Microsoft.Win32


Public Class MainForm

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
	End Sub

#Region " Constants "

   ''' <summary>
   ''' Plain XML name used only as a temporary file: SaveFile writes it, encrypts it into CRYPTFILE,
   ''' then deletes it.
   ''' </summary>
   Private Const LICENSEFILE As String = "config.xml"
   ''' <summary>
   ''' Encrypted configuration read by LoadFile and written by SaveFile, both passing ENCRYPTION_KEY
   ''' to FileEncryption.
   ''' </summary>
   Private Const CRYPTFILE As String = "config.bin"
   Private Const ENCRYPTION_KEY As String = "ENCRYPTION_KEY_PLACEHOLDER"
   ''' <summary>
   ''' Client limit in force until a valid key file supplies its own count. A count of -1 from the
   ''' key means no limit.
   ''' </summary>
   Private Const DEFAULTLICENSECOUNT As Integer = 2

#End Region

#Region " Variables "

   ''' <summary>
   ''' Set by adding or removing machines. On OK it decides whether to offer an iisreset.
   ''' </summary>
   Private MachineListChanged As Boolean = False
   ''' <summary>
   ''' True only after EnableLicensedMachines has matched the key file to this processor. It
   ''' controls the machine panel and whether accounts are saved.
   ''' </summary>
   Private IsValidKey As Boolean = False
   ''' <summary>
   ''' Compared with the list count in UpdateMachineLicenseText and SaveFile. -1 disables the cap.
   ''' </summary>
   Private TotalClientLicenses As Integer = DEFAULTLICENSECOUNT
   ''' <summary>
   ''' Taken from the decrypted config and written back unchanged by SaveFile. The form never edits
   ''' it.
   ''' </summary>
   Private ServerKey As String = ""
   ''' <summary>
   ''' Account names read from the key file, cleared and refilled on each successful key read.
   ''' </summary>
   Private Accounts As New ArrayList

#End Region

   Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

       Try

           ' The single column is 30 pixels narrower than the list itself.
           Dim nWidth As Integer = Me.lvwMachine.Size.Width - 30
           Me.lvwMachine.Columns.Clear()
           Me.lvwMachine.Columns.Add("Machine", nWidth, HorizontalAlignment.Left)

           lblKeyHeader.Text = "This default functionality requires no licensing. This enables you to add two client machines to test synchronization. When you wish to allow more client machines to access this service, you must obtain a valid license key. Use the key prompt to submit to Dormevo when purchasing a server key. The key is tied to this machine and will not work on any other machine. The key also identifies the number of server accounts available and the number of client machines that may access this server."
           lblMachineHeader.Text = "The license key does not exist or is invalid. You cannot allow client machines access unless you have a valid license key."
           lblLicense.Text = "This is an UNLICENSED server."
           ' Shows the processor ID that a key file must contain in order to match this machine.
           Me.txtKeyPrompt.Text = ManagementInfo.GetProcesserID()

           ' FilePath returns "" when the registry entry cannot be read. End then stops the whole
           ' application at once.
           If Me.FilePath = "" Then
               MsgBox("The Dormevo Enterprise Server is not properly setup on this machine!", MsgBoxStyle.Exclamation, "Error!")
               End
           End If

           'check for key
           Me.EnableLicensedMachines()

           ' The key is read before the config so that the client limit is known. LoadFile calls
           ' EnableLicensedMachines again after filling the list.
           Me.LoadFile()
           UpdateMachineLicenseText()
           ' Runs after LoadFile has set the radio buttons, so the right set of database fields is
           ' enabled.
           Me.RefreshDbConnection()

           ' Runs last so arguments override the loaded values. A complete set saves and closes
           ' the form.
           LoadCommandLine()

       Catch ex As Exception
           Throw ex
       End Try

   End Sub

   Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
       Try

           ' The trimmed text is written back to the box, and blank entries are ignored. No
           ' duplicate check is made.
           Me.txtMachine.Text = Me.txtMachine.Text.Trim()
           If Me.txtMachine.Text = "" Then Exit Sub

           Dim item As New ListViewItem(Me.txtMachine.Text)
           Me.lvwMachine.Items.Add(item)
           Me.txtMachine.Text = ""
           Me.txtMachine.Focus()
           Me.MachineListChanged = True
           ' With a limit of 2, adding the second machine shows Available (0) and disables Add.
           UpdateMachineLicenseText()

       Catch ex As Exception
           Throw ex
       End Try
   End Sub

   Private Sub cmdRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
       Try

           If Me.lvwMachine.SelectedItems.Count > 0 Then
               If MsgBox("Do you wish to remove the selected items?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Remove?") <> MsgBoxResult.Yes Then Exit Sub

               ' Removing an item also drops it from SelectedItems, so walking from the last index
               ' down keeps the remaining indices valid.
               For j As Integer = Me.lvwMachine.SelectedItems.Count - 1 To 0 Step -1
                   Me.lvwMachine.Items.Remove(Me.lvwMachine.SelectedItems(j))
                   Me.MachineListChanged = True
                   UpdateMachineLicenseText()
               Next
           End If

       Catch ex As Exception
           Throw ex
       End Try
   End Sub


   Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
       Try

           ' SaveFile shows its own message and returns False when validation fails, which keeps
           ' the form open.
           If Not Me.SaveFile Then Exit Sub
           If MachineListChanged = True Then
               If MsgBox("You have changed the list of licensed machines. This will not take effect until IIS is restarted. Would you like to restart IIS now?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Restart IIS?") = MsgBoxResult.Yes Then
                   Me.Cursor = Cursors.WaitCursor
                   Try
                       ' Waits for iisreset to exit. If it fails, the error is shown and the form
                       ' still closes.
                       Shell("iisreset", AppWinStyle.MinimizedNoFocus, True)
                   Catch
                       MsgBox("An error occurred while trying to restart IIS!", MsgBoxStyle.Exclamation, "Error!")
                   Finally
                       Me.Cursor = Cursors.Default
                   End Try
               End If
           End If
           Me.Close()

       Catch ex As Exception
           Throw ex
       End Try
   End Sub

   Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
       Me.Close()
   End Sub

   ''' <summary>
   ''' Returns True without touching the form when the encrypted file is missing or decrypts to "",
   ''' so the defaults stay.
   ''' </summary>
   Private Function LoadFile() As Boolean
       Me.Cursor = Cursors.WaitCursor

       Try
           If Not File.Exists(Me.FilePath & CRYPTFILE) Then Return True

           Dim crypt As String
           If File.Exists(Me.FilePath & CRYPTFILE) Then
               Dim encrypter As New FileEncryption(ENCRYPTION_KEY)
               crypt = encrypter.DecryptFile(Me.FilePath & CRYPTFILE)
           End If
           If crypt = "" Then Return True

           Dim configDoc As XmlDocument = New XmlDocument
           configDoc.LoadXml(crypt)
           ' GetNodeValue returns "" for missing elements, so absent settings load as blank fields
           ' instead of failing.
           ServerKey = GetNodeValue(configDoc, "//configuration/serverkey")

           'load database
           Me.txtDbServer.Text = Me.GetNodeValue(configDoc.DocumentElement, "//configuration/connection/server")
           Me.txtDbName.Text = Me.GetNodeValue(configDoc.DocumentElement, "//configuration/connection/name")
           Me.txtDbLogin.Text = Me.GetNodeValue(configDoc.DocumentElement, "//configuration/connection/login")
           Me.txtDbPWD.Text = Me.GetNodeValue(configDoc.DocumentElement, "//configuration/connection/password")
           ' The verify box gets the same password, so saving without edits passes SaveFile's
           ' match check.
           Me.txtDbVerify.Text = Me.txtDbPWD.Text
           Dim useConnectionString As String = Me.GetNodeValue(configDoc.DocumentElement, "//configuration/connection/useconnectionstring")
           ' A missing flag means separate fields. Boolean.Parse accepts the "True"/"False" text
           ' SaveFile writes and throws on other text, which is rethrown.
           If useConnectionString = "" Then useConnectionString = "False"
           Me.optDb2.Checked = Boolean.Parse(useConnectionString)
           Me.optDb1.Checked = Not Me.optDb2.Checked
           'connection string
           If Me.optDb2.Checked Then
               ' The stored string is shown only in connection-string mode. In the other mode
               ' SaveFile regenerates it from the fields.
               Me.txtDbConnectionString.Text = Me.GetNodeValue(configDoc.DocumentElement, "//configuration/connection/connectionstring")
           End If

           'load machines
           Dim nl As XmlNodeList = configDoc.DocumentElement.SelectNodes("//configuration/client/machine")
           ' Each machine element appends a row. The list is not cleared first, and during Load it
           ' starts out empty.
           For Each n As XmlNode In nl
               Dim machine As String = Me.GetNodeValue(n, "name")
               Dim item As New ListViewItem(machine)
               Me.lvwMachine.Items.Add(item)
           Next

           'disable machines if necessary
           Me.EnableLicensedMachines()

           Return True
       Catch ex As Exception
           Throw ex
       Finally
           Me.Cursor = Cursors.Default
       End Try

   End Function


   ''' <summary>
   ''' Validates, builds a fresh XML document, saves it as plain XML, encrypts it into CRYPTFILE and
   ''' deletes the plain file. It returns False on validation or delete failure, and other errors
   ''' propagate.
   ''' </summary>
   Private Function SaveFile() As Boolean

       'check database information
       Me.txtDbServer.Text = Me.txtDbServer.Text.Trim()
       Me.txtDbName.Text = Me.txtDbName.Text.Trim()
       Me.txtDbLogin.Text = Me.txtDbLogin.Text.Trim()
       Me.txtDbPWD.Text = Me.txtDbPWD.Text.Trim()
       Me.txtDbVerify.Text = Me.txtDbVerify.Text.Trim()
       ' With the separate fields selected, server, database and login must be filled; an empty
       ' password passes. With the connection string selected these fields are disabled and not asked for.
       If Me.optDb1.Checked AndAlso (Me.txtDbServer.Text = "" OrElse Me.txtDbName.Text = "" OrElse Me.txtDbLogin.Text = "") Then
           MsgBox("Neither the Server, Database name, or User name can be empty!", MsgBoxStyle.Exclamation, "Error!")
           Return False
       End If
       ' Both boxes were trimmed above. The check runs in either connection mode.
       If Me.txtDbPWD.Text <> Me.txtDbVerify.Text Then
           MsgBox("The password is not verified!", MsgBoxStyle.Exclamation, "Error!")
           Return False
       End If

       Me.Cursor = Cursors.WaitCursor
       Try

           'save file
           Dim path As String = Me.FilePath & LICENSEFILE
           Dim doc As New XmlDocument
           Dim s As String
           ' The document is rebuilt from scratch, so any element not produced below is dropped
           ' from the saved file.
           s = "<?xml version=""1.0"" ?><configuration/>"
           doc.LoadXml(s)

           Dim node As XmlNode = doc.CreateNode(XmlNodeType.Element, "serverkey", "")
           node.InnerText = Me.ServerKey
           doc.DocumentElement.AppendChild(node)
           Dim parentNode As XmlNode
           Dim childNode As XmlNode

           'add connection
           node = doc.CreateNode(XmlNodeType.Element, "connection", "")
           doc.DocumentElement.AppendChild(node)
           parentNode = node
           'add connection values
           childNode = doc.CreateNode(XmlNodeType.Element, "server", "")
           childNode.InnerText = Me.txtDbServer.Text
           parentNode.AppendChild(childNode)
           childNode = doc.CreateNode(XmlNodeType.Element, "name", "")
           childNode.InnerText = Me.txtDbName.Text
           parentNode.AppendChild(childNode)
           childNode = doc.CreateNode(XmlNodeType.Element, "login", "")
           childNode.InnerText = Me.txtDbLogin.Text
           parentNode.AppendChild(childNode)
           childNode = doc.CreateNode(XmlNodeType.Element, "password", "")
           childNode.InnerText = Me.txtDbPWD.Text
           parentNode.AppendChild(childNode)
           childNode = doc.CreateNode(XmlNodeType.Element, "connectionstring", "")
           ' Stores either the string generated from the fields or the typed one, depending on the
           ' selected mode.
           childNode.InnerText = Me.GetConnectionString()
           parentNode.AppendChild(childNode)
           childNode = doc.CreateNode(XmlNodeType.Element, "useconnectionstring", "")
           ' Written as "True" or "False" for LoadFile's Boolean.Parse.
           childNode.InnerText = Me.optDb2.Checked.ToString()
           parentNode.AppendChild(childNode)


           node = doc.CreateNode(XmlNodeType.Element, "client", "")
           doc.DocumentElement.AppendChild(node)
           parentNode = node

           'cap the number of machines
           If Me.TotalClientLicenses = -1 OrElse Me.TotalClientLicenses >= Me.lvwMachine.Items.Count Then
               ' Machines are written only when the whole list fits the limit. With a limit of 2
               ' and three machines listed, client is saved empty.
               For Each machineItem As ListViewItem In Me.lvwMachine.Items
                   childNode = doc.CreateNode(XmlNodeType.Element, "machine", "")
                   parentNode.AppendChild(childNode)
                   node = doc.CreateNode(XmlNodeType.Element, "name", "")
                   node.InnerText = machineItem.SubItems(0).Text
                   childNode.AppendChild(node)
               Next
           End If

           'add accounts
           node = doc.CreateNode(XmlNodeType.Element, "server", "")
           doc.DocumentElement.AppendChild(node)
           parentNode = node
           ' Without a valid key the server element is written with no accounts.
           If Me.IsValidKey Then
               For Each account As String In Me.Accounts
                   childNode = doc.CreateNode(XmlNodeType.Element, "account", "")
                   parentNode.AppendChild(childNode)
                   node = doc.CreateNode(XmlNodeType.Element, "name", "")
                   node.InnerText = account
                   childNode.AppendChild(node)
               Next

           End If

           'save file
           If File.Exists(path) Then File.Delete(path)
           ' Reports and stops if the plain file still exists after the delete, before anything is
           ' overwritten.
           If File.Exists(path) Then
               MsgBox("The XML file could not be removed!", MsgBoxStyle.Exclamation, "Error!")
               Return False
           End If

           doc.Save(path)

           'encrypt
           Dim encrypter As New FileEncryption(ENCRYPTION_KEY)
           ' LoadFile reads this encrypted copy. The plain XML is deleted right after.
           encrypter.EncryptFile(path, Me.FilePath & CRYPTFILE)

           File.Delete(Me.FilePath & LICENSEFILE)

           Return True
       Catch ex As Exception
           Throw ex
       Finally
           Me.Cursor = Cursors.Default
       End Try
   End Function

   ''' <summary>
   ''' Example for separate fields: server SQL1, database Sync, login sa, password x gives
   ''' workstation id="SQL1";packet size=4096;user id=sa;password=x;data source=SQL1;persist
   ''' security info=False;initial catalog=Sync. If neither option is checked the result is "".
   ''' </summary>
   Private Function GetConnectionString() As String
       Dim s As String = ""
       If Me.optDb1.Checked Then
           s = "workstation id=""" & Me.txtDbServer.Text & """;packet size=4096;user id=" & Me.txtDbLogin.Text & ";password=" & Me.txtDbPWD.Text & ";data source=" & Me.txtDbServer.Text & ";persist security info=False;initial catalog=" & Me.txtDbName.Text & ""
       ElseIf Me.optDb2.Checked Then
           s = Me.txtDbConnectionString.Text
       End If
       Return s
   End Function

   ''' <summary>
   ''' Reads the key file named after this processor's ID. Only when the stored key equals that ID
   ''' does it take the client count and accounts and mark the server licensed.
   ''' </summary>
   Private Sub EnableLicensedMachines()

       ' Reset first so any failed read below leaves the server unlicensed.
       Me.IsValidKey = False

       ' This early return also skips the panel and label setup at the end.
       If File.Exists(Me.KeyFile) = False Then
           Me.IsValidKey = False
           Return
       End If

       Try
           Dim f As New Dormevo.Utility.Encryption.FileEncryption("LICENSE_KEY_PLACEHOLDER")
           Dim decryptKey As String = f.DecryptFile(Me.KeyFile)

           Dim doc As New XmlDocument()
           doc.LoadXml(decryptKey)

           ' SelectSingleNode returns Nothing for a missing element, and reading InnerText then
           ' throws into the empty Catch below.
           Dim licensedKey As String = doc.SelectSingleNode("//configuration/server/key").InnerText
           Dim licenseCount As String = doc.SelectSingleNode("//configuration/client/count").InnerText

           Dim key As String = ManagementInfo.GetProcesserID()
           ' A key for another processor jumps to the panel setup with IsValidKey still False.
           If key <> licensedKey Then Exit Try
           Try
               ' A non-numeric count returns at once and skips the panel setup.
               Me.TotalClientLicenses = Integer.Parse(licenseCount)
           Catch ex As Exception
               Return
           End Try

           'add accounts
           Dim nl As XmlNodeList = doc.SelectNodes("//configuration/server/account")
           ' Cleared so that applying a key again does not duplicate accounts.
           Accounts.Clear()
           For Each node As XmlNode In nl
               Accounts.Add(node.InnerText)
           Next

           lblLicense.Text = "This is a licensed server."
           cmdApplyKey.Visible = False
           Me.IsValidKey = True
           Me.UpdateMachineLicenseText()

       Catch ex As Exception
       End Try

       ' Licensed servers show the machine panel. Otherwise the header label is moved onto the
       ' page, inset 8 pixels, covering it.
       Me.pnlMachine.Visible = Me.IsValidKey
       Me.lblMachineHeader.Visible = Not Me.IsValidKey
       pagMachine.Controls.Add(Me.lblMachineHeader)
       Me.lblMachineHeader.Location = New Point(8, 8)
       Me.lblMachineHeader.Size = New Size(pagMachine.Width - 16, pagMachine.Height - 16)
   End Sub

#Region " Routines "

   ''' <summary>
   ''' XPath is evaluated from node. A path starting with // searches the whole document whatever
   ''' node is passed. Missing matches give "".
   ''' </summary>
   Private Function GetNodeValue(ByVal node As XmlNode, ByVal key As String) As String
       Dim childnode As XmlNode = node.SelectSingleNode(key)
       If childnode Is Nothing Then
           Return ""
       Else
           Return childnode.InnerText
       End If
   End Function

   Private Sub UpdateMachineLicenseText()

       ' When the limit is -1, Add's enabled state is left as it was.
       If Me.TotalClientLicenses = -1 Then
           lblMachineLicense.Text = "Client Licenses Unlimited"
       Else
           ' Goes negative if the list exceeds the limit. For example, a limit of 2 with 3
           ' machines shows Available (-1) and Add is disabled.
           Dim availableClients As Integer = Me.TotalClientLicenses - Me.lvwMachine.Items.Count
           Me.lblMachineLicense.Text = "Client Licenses     Used (" & (Me.lvwMachine.Items.Count).ToString() & ")     Available (" & availableClients.ToString() & ")"
           cmdAdd.Enabled = availableClients > 0
       End If

   End Sub

   ''' <summary>
   ''' Arguments take the form key:value, for example dbserver:SQL1.
   ''' </summary>
   Private Sub LoadCommandLine()

       Dim args() As String = System.Environment.GetCommandLineArgs()

       'get database name 
       Dim dbName As String
       Dim dbPassword As String
       Dim dbServer As String
       Dim dbUser As String
       Dim serverName As String

       ' Starts at 1 because index 0 holds the program path.
       For i As Integer = 1 To args.Length - 1
           Dim line As String = args(i).Trim()
           Dim offset As Integer = line.IndexOf(":")
           ' Any argument without a colon, or with an unknown key, stops parsing and nothing is
           ' applied.
           If offset = -1 Then Exit Sub
           Dim key As String = line.Substring(0, offset)
           Select Case key

               Case "dbserver"
                   ' Takes the text after the first colon, so values may themselves contain
                   ' colons.
                   dbServer = line.Substring(offset + 1, line.Length - offset - 1)
               Case "dbname"
                   dbName = line.Substring(offset + 1, line.Length - offset - 1)
               Case "dbuser"
                   dbUser = line.Substring(offset + 1, line.Length - offset - 1)
               Case "dbpwd"
                   dbPassword = line.Substring(offset + 1, line.Length - offset - 1)
               Case "webserver"
                   serverName = line.Substring(offset + 1, line.Length - offset - 1)
               Case Else
                   Exit Sub
           End Select
       Next

       ' All five values are required. Unset strings are Nothing, which VB treats as equal to "",
       ' so any missing argument leaves the form untouched.
       If dbServer = "" Then Return
       If dbName = "" Then Return
       If dbUser = "" Then Return
       If dbPassword = "" Then Return
       If serverName = "" Then Return

       Me.txtDbLogin.Text = dbUser
       Me.txtDbName.Text = dbName
       Me.txtDbPWD.Text = dbPassword
       Me.txtDbVerify.Text = dbPassword
       Me.txtDbServer.Text = dbServer
       ' The machine list is replaced by the single web server name.
       Me.lvwMachine.Items.Clear()
       Me.lvwMachine.Items.Add(serverName)


       ' Called directly: during Load the form is not yet visible, and PerformClick on a button
       ' that cannot be selected does nothing.
       cmdOK_Click(Me.cmdOK, EventArgs.Empty)


   End Sub

#End Region

#Region " Properties "

   ''' <summary>
   ''' Reads the registry on each access and ends the path with exactly one backslash, so "C:\Srv"
   ''' and "C:\Srv\" both give "C:\Srv\". A missing key makes reg Nothing, the exception is logged
   ''' and "" is returned.
   ''' </summary>
   Public ReadOnly Property FilePath() As String
       Get
           Try
               Dim reg As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Dormevo\WebServices\Install")
               Dim registeredPath As String = CStr(reg.GetValue("DestinationPath"))
               registeredPath = registeredPath.TrimEnd("\".ToCharArray()) & "\"
               Return registeredPath
           Catch ex As Exception
               ' Uses the assembly's full name as the event log source.
               EventLog.WriteEntry(System.Reflection.Assembly.GetExecutingAssembly.FullName, ex.ToString)
           End Try
           Return ""
       End Get
   End Property

#End Region

   ''' <summary>
   ''' Copies the chosen file over KeyFile, creating the folder if needed, then reads it again to
   ''' apply the license.
   ''' </summary>
   Private Sub cmdApplyKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApplyKey.Click

       Dim dlg As New OpenFileDialog
       With dlg
           .Title = "Find key file"
           .FileName = "*.key"
           .Filter = "Dormevo Key Files (*.key)|*.key"
           .FilterIndex = 0
       End With

       If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
           Dim f As New FileInfo(Me.KeyFile)
           Directory.CreateDirectory(f.Directory.FullName)
           File.Copy(dlg.FileName, Me.KeyFile, True)
           EnableLicensedMachines()
       End If
   End Sub

   Private Sub txtMachine_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMachine.KeyPress
       ' Pressing Enter in the machine box acts like the Add button.
       If CStr(e.KeyChar) = vbCr Then
           Me.cmdAdd.PerformClick()
       End If
   End Sub

   Private Sub optDb1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optDb1.CheckedChanged
       RefreshDbConnection()
   End Sub

   Private Sub optDb2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optDb2.CheckedChanged
       RefreshDbConnection()
   End Sub

   ''' <summary>
   ''' Separate fields and their labels follow optDb1, and the connection-string box follows optDb2.
   ''' Both radio handlers call this, since switching changes both.
   ''' </summary>
   Private Sub RefreshDbConnection()
       Me.txtDbLogin.Enabled = Me.optDb1.Checked
       Me.txtDbName.Enabled = Me.optDb1.Checked
       Me.txtDbPWD.Enabled = Me.optDb1.Checked
       Me.txtDbServer.Enabled = Me.optDb1.Checked
       Me.txtDbVerify.Enabled = Me.optDb1.Checked
       Me.lblDb1.Enabled = Me.optDb1.Checked
       Me.lblDb2.Enabled = Me.optDb1.Checked
       Me.lblDb3.Enabled = Me.optDb1.Checked
       Me.lblDb4.Enabled = Me.optDb1.Checked
       Me.lblDb5.Enabled = Me.optDb1.Checked

       Me.txtDbConnectionString.Enabled = Me.optDb2.Checked
       Me.lblDb6.Enabled = Me.optDb2.Checked
   End Sub

   ''' <summary>
   ''' For example, "C:\Srv\" plus the processor ID plus ".key". A key file is therefore looked for
   ''' only under this machine's ID.
   ''' </summary>
   Private ReadOnly Property KeyFile() As String
       Get
           Return Me.FilePath & ManagementInfo.GetProcesserID() & ".key"
       End Get
   End Property

   ''' <summary>
   ''' Returns the executable's folder with a trailing backslash. The parent of the executable's
   ''' path is its folder. Errors are logged and Nothing is returned.
   ''' </summary>
   Public Function AppPath() As String
       Try
           Dim path As String = Application.ExecutablePath
           path = (New DirectoryInfo(path)).Parent.FullName
           If path.EndsWith("\") = False Then path &= "\"
           Return path
       Catch ex As Exception
           System.Diagnostics.EventLog.WriteEntry(System.Reflection.Assembly.GetExecutingAssembly.FullName, ex.ToString)
       End Try
       Return Nothing
   End Function

End Class
