''' <summary>
''' Shows the LCA profile page whose address the caller put in lcaUrl before creating the form.
''' The page is downloaded as text into a read-only box; the link above it opens the page in the
''' default browser.
''' </summary>
Public Class LCAProfile
    Inherits System.Windows.Forms.Form

    Friend WithEvents llUrl As System.Windows.Forms.LinkLabel
    Friend WithEvents txtPage As System.Windows.Forms.TextBox
    Private WithEvents client As System.Net.WebClient

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.llUrl = New System.Windows.Forms.LinkLabel()
        Me.txtPage = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'llUrl
        '
        Me.llUrl.Dock = System.Windows.Forms.DockStyle.Top
        Me.llUrl.Name = "llUrl"
        Me.llUrl.Padding = New System.Windows.Forms.Padding(4)
        Me.llUrl.Size = New System.Drawing.Size(800, 24)
        '
        'txtPage
        '
        Me.txtPage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtPage.Multiline = True
        Me.txtPage.Name = "txtPage"
        Me.txtPage.ReadOnly = True
        Me.txtPage.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtPage.WordWrap = False
        '
        'LCAProfile
        '
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Controls.Add(Me.txtPage)
        Me.Controls.Add(Me.llUrl)
        Me.Name = "LCAProfile"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "LCA profile"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Private Sub LCAProfile_Load(sender As Object, e As EventArgs) Handles Me.Load
        llUrl.Text = lcaUrl
        txtPage.Text = "Loading..."
        Try
            client = New System.Net.WebClient
            client.Encoding = Encoding.UTF8
            client.DownloadStringAsync(New Uri(lcaUrl))
        Catch ex As Exception
            txtPage.Text = ex.Message
        End Try
    End Sub

    Private Sub client_DownloadStringCompleted(sender As Object, e As System.Net.DownloadStringCompletedEventArgs) Handles client.DownloadStringCompleted
        If e.Cancelled Then
            ' Nothing to show: the form was closed.
        ElseIf e.Error IsNot Nothing Then
            txtPage.Text = e.Error.Message
        Else
            ' A multiline TextBox breaks lines only at CR LF.
            txtPage.Text = e.Result.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
        End If
        client.Dispose()
    End Sub

    Private Sub LCAProfile_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' A download still running is cancelled, so its completion does not write to the closed
        ' form.
        If client IsNot Nothing AndAlso client.IsBusy Then client.CancelAsync()
    End Sub

    Private Sub llUrl_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llUrl.LinkClicked
        Try
            Process.Start(lcaUrl)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "LCA profile")
        End Try
    End Sub

End Class
