' An About dialog, owned by the main MDI frame, that fills every caption from localized resource
' strings and launches outside targets when the user clicks a button or link. The constructor sets
' the owner, loads the strings and then attaches the update address to its link. Each click
' handler hands its target to the shell, and any launch failure is swallowed so the dialog stays
' open.
Option Strict On
Option Explicit On 

Imports System.Windows.Forms
Imports Microsoft.VisualBasic

Public Class frmAbout

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Setting the owner keeps the dialog above the main frame and minimizes it along with that
        ' frame.
        Owner = CType(modStartUp.MDIFrame, Form)
        LoadStrings()

        ' The link spans the whole caption, from index 0 to its length; its LinkData holds the
        ' address with the version and language appended.
        llUpdate.Links.Add(0, llUpdate.Text.Length, "http://ofp.example/ofpmde/update.aspx?version=" & Application.ProductVersion & "&lang=" & modStartUp.UI.Language)

    End Sub

    Private Sub LoadStrings()
        ' The application title is inserted into the localized window-title template.
        Me.Text = FormatMsg(GetRsc("FRM_ABOUT"), GetRsc("APP_TITLE"))
        lblAppName.Text = GetRsc("APP_TITLE")
        lblVersion.Text = FormatMsg(GetRsc("FRM_ABOUT_LBL_VERSION"), Application.ProductVersion)
        lblAuthor.Text = GetRsc("FRM_ABOUT_LBL_AUTHOR")
        lblEmail.Text = GetRsc("FRM_ABOUT_LBL_AUTHOR_EMAIL")
        lblWebAuthor.Text = GetRsc("FRM_ABOUT_LBL_AUTHOR_WEB")
        lblWebApp.Text = GetRsc("FRM_ABOUT_LBL_APP_WEB")
        lblDescription.Text = FormatMsg(GetRsc("FRM_ABOUT_LBL_DESCRIPTION"), "")

    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub btnSysInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSysInfo.Click
        Try
            ' The shell resolves the executable by name. If it cannot be started, the exception is
            ' ignored.
            Diagnostics.Process.Start("MSINFO32.EXE")
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Private Sub llEmail_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llEmail.LinkClicked
        Try
            ' The "mailto:" prefix makes the shell open the default mail client, addressed to
            ' whatever the label displays.
            Diagnostics.Process.Start("mailto:" & CType(sender, LinkLabel).Text)
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Private Sub llWebAuthor_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llWebAuthor.LinkClicked
        Try
            ' The displayed text itself serves as the address, so the caption must be a full URL.
            Diagnostics.Process.Start(CType(sender, LinkLabel).Text)
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Private Sub llWebApp_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llWebApp.LinkClicked
        Try
            Diagnostics.Process.Start(CType(sender, LinkLabel).Text)
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Private Sub llUpdate_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llUpdate.LinkClicked
        Try
            ' This reads LinkData rather than Text, so the caption can be any localized wording.
            Diagnostics.Process.Start(CStr(e.Link.LinkData))
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

End Class
