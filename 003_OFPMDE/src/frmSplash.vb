' Shows an about/splash window whose labels are filled from resource strings at construction,
' opens mail or web targets from its link labels, and closes itself when Timer1 fires or the form
' is clicked.
Option Explicit On 

Public Class frmSplash
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.Owner = MDIFrame
        ' Must run after InitializeComponent, because it writes into label controls that call
        ' creates.
        LoadStrings()
    End Sub

#End Region

#Region " Private methods "

    Private Sub LoadStrings()
        Me.Text = FormatMsg(GetRsc("FRM_ABOUT"), New String() {GetRsc("APP_TITLE")})
        lblAppName.Text = GetRsc("APP_TITLE")
        ' FormatMsg fills the version template with Application.ProductVersion, as the title
        ' template gets the application title.
        lblVersion.Text = FormatMsg(GetRsc("FRM_ABOUT_LBL_VERSION"), New String() {Application.ProductVersion})
        lblAuthor.Text = GetRsc("FRM_ABOUT_LBL_AUTHOR")
        lblEmail.Text = GetRsc("FRM_ABOUT_LBL_AUTHOR_EMAIL")
        lblWebAuthor.Text = GetRsc("FRM_ABOUT_LBL_AUTHOR_WEB")
        lblWebApp.Text = GetRsc("FRM_ABOUT_LBL_APP_WEB")
        lblDescription.Text = FormatMsg(GetRsc("FRM_SPLASH_LBL_DESCRIPTION"), New String() {""})
    End Sub

#End Region ' Private methods

#Region " Control methods "

    Private Sub llEmail_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llEmail.LinkClicked
        Try
            ' The clicked label's own text becomes the address, prefixed with "mailto:" so the
            ' shell opens a mail handler; any launch failure is swallowed.
            System.Diagnostics.Process.Start("mailto:" + CType(sender, LinkLabel).Text)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub llWebAuthor_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llWebAuthor.LinkClicked
        Try
            ' The label text goes to the shell unchanged, so it must be something the system can
            ' open.
            System.Diagnostics.Process.Start(CType(sender, LinkLabel).Text)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub llWebApp_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llWebApp.LinkClicked
        Try
            System.Diagnostics.Process.Start(CType(sender, LinkLabel).Text)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The timer is stopped before Close so Tick cannot fire again while the form closes.
        Timer1.Stop()
        Timer1.Enabled = False
        Me.Close()
    End Sub

    Private Sub frmSplash_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        Timer1.Stop()
        Timer1.Enabled = False
        Me.Close()
    End Sub

#End Region ' Control methods

End Class
