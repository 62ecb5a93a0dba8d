' Shows the accounts fetched through ScheduleController1 in a list view and lets the user add or
' remove them before sending the whole DataSet back on OK. The caller sets URL and AccountId, then
' calls RefreshForm, which fills lvwAccount from the "account" table. Add and Remove change
' AccountDataTable and the list together, so the two stay in step. Cancel closes without sending
' anything. After closing, NeedReload tells the caller whether the row whose account_guid equals
' the AccountId in use at refresh time was deleted.
Imports Dormevo.Controls
Imports Dormevo.Schedule
Public Class AccountForm
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region " Instance Variables "

    Private m_AccountId As String = ""
    Private m_URL As String = ""
    Private AccountDataset As DataSet
    Private AccountDataTable As DataTable
    Private OriginalAccountId As String
    ''' <summary>
    ''' Set to True only in cmdRemove_Click, and never reset to False.
    ''' </summary>
    Private m_NeedReload As Boolean = False

#End Region

#Region " Accessory Methods "

    Public ReadOnly Property NeedReload() As Boolean
        Get
            NeedReload = m_NeedReload
        End Get
    End Property

    Public Property URL() As String
        Get
            URL = m_URL
        End Get
        Set(ByVal Value As String)
            m_URL = Value
        End Set
    End Property

    Public Property AccountId() As String
        Get
            AccountId = m_AccountId
        End Get
        Set(ByVal Value As String)
            m_AccountId = Value
        End Set
    End Property

    Public Sub RefreshForm()
        ' Kept so cmdRemove_Click can tell whether the account the form was opened with is being
        ' deleted.
        OriginalAccountId = AccountId

        ' get all accounts
        ScheduleController1.WebServiceURL = URL
        ScheduleController1.AccountId = AccountId
        ' The administrator login is a setting of the running program: appSettings AdminLogin and
        ' AdminPassword in its .exe.config.
        Dim settings As KeyValueConfigurationCollection = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).AppSettings.Settings
        ' The returned DataSet is kept whole, because cmdOK_Click passes this same object, with
        ' all local additions and deletions, to UpdateAccounts.
        AccountDataset = ScheduleController1.GetAccounts("", settings("AdminLogin").Value, settings("AdminPassword").Value)
        lvwAccount.Items.Clear()
        AccountDataTable = AccountDataset.Tables("account")
        Dim dr As DataRow
        For Each dr In AccountDataTable.Rows
            LoadRow(dr)
        Next
        ' Selecting the first item gives Remove a target without a click.
        If lvwAccount.Items.Count > 0 Then
            lvwAccount.Items(0).Selected = True
        End If
    End Sub

#End Region

#Region "Event Handlers"

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        ' Only here do changes leave the form; until then they exist only in AccountDataset.
        ScheduleController1.UpdateAccounts(AccountDataset)
        Me.Close()

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Me.Close()

    End Sub

    Private Sub AccountForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        lvwAccount.Columns.Add("Name", 200, HorizontalAlignment.Left)
        lvwAccount.Columns.Add("Notes", 400, HorizontalAlignment.Left)

    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click

        Dim dr As DataRow = AccountDataTable.NewRow()

        ' Each new account gets a fresh GUID string as its key, the same column that
        ' cmdRemove_Click compares with OriginalAccountId.
        dr("account_guid") = Guid.NewGuid.ToString()
        dr("name") = txtName.Text
        dr("password") = txtPassword.Text
        dr("notes") = txtNotes.Text
        dr("date_added") = Now
        ' The row is added to the table before the list item is built, so its Tag refers to a row
        ' inside the DataSet that OK sends.
        AccountDataTable.Rows.Add(dr)
        LoadRow(dr)

        ' reset the form
        txtName.Text = ""
        txtPassword.Text = ""
        txtNotes.Text = ""

    End Sub

    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemove.Click

        ' With only one item listed, removal stops here, so at least one account stays.
        If lvwAccount.Items.Count = 1 Then
            MessageBox.Show("You cannot remove the last account.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If lvwAccount.SelectedItems.Count > 0 Then

            ' find the DataRow in the DataTable
            Dim dr As DataRow() = AccountDataTable.Select("name='" & lvwAccount.SelectedItems(0).Text.Replace("'", "''") & "'")
            If dr.Length > 0 Then
                If dr(0).Item("account_guid") = OriginalAccountId Then
                    m_NeedReload = True
                End If
                ' Delete marks a loaded row as deleted instead of dropping it, so the change
                ' travels with the DataSet.
                dr(0).Delete()
                lvwAccount.Items.Remove(lvwAccount.SelectedItems(0))
            Else
                MsgBox("There was an error in account selection!", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Error!")
            End If
        End If

    End Sub

    Private Sub txtPassword_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtPassword.Validating

        txtPassword.Text = txtPassword.Text.Trim

    End Sub

    Private Sub txtNotes_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtNotes.Validating

        txtNotes.Text = txtNotes.Text.Trim

    End Sub

    Private Sub txtName_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtName.Validating

        ' make sure name is unique
        txtName.Text = txtName.Text.Trim
        If lvwAccount.Items.Count <> 0 Then
            Dim item As ListViewItem
            For Each item In lvwAccount.Items
                ' The comparison ignores case, so "Bob" and "bob" clash. Cancel keeps focus in the
                ' box until the name is changed.
                If item.Text.ToLower.Equals(txtName.Text.ToLower) Then
                    e.Cancel = True
                    MsgBox("The name must be unique!", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Error!")
                End If
            Next
        End If

    End Sub

#End Region

#Region "Private Methods"

    Private Sub LoadRow(ByVal dr As DataRow)

        Dim itm As New ListViewItem()
        itm.Tag = dr
        ' Appending "" turns a DBNull value into an empty string instead of raising an error.
        itm.SubItems(0).Text = dr("name") & ""
        itm.SubItems.Add(dr("notes") & "")
        lvwAccount.Items.Add(itm)

    End Sub

#End Region

End Class
