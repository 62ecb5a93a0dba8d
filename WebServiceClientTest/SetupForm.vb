Public Class SetupForm
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region " Instance Variables "

    Private m_AccountId As String = ""
    Private m_URL As String = ""

#End Region

#Region " Accessory Methods "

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

    ''' <summary>
    ''' Call this after setting URL and AccountId and before showing the form.
    ''' </summary>
    Public Sub RefreshForm()
        txtURL.Text = URL
        txtAccountId.Text = AccountId
    End Sub

#End Region

#Region "Event Handlers"

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        ' The properties change only on OK; Cancel leaves them as they were set.
        URL = txtURL.Text.Trim
        AccountId = txtAccountId.Text.Trim
        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Me.DialogResult = DialogResult.Cancel
        Me.Close()

    End Sub

#End Region

End Class
