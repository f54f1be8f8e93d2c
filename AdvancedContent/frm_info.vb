' Shows the first *info.txt in the application folder as plain text, closes with OK or Cancel as
' its result, and opens a clicked link label's text as a document.
Imports System.Windows.Forms

Public Class frm_info

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frm_info_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim asPrg As String() = IO.Directory.GetFiles(gl_sPathApplication, "*info.txt", IO.SearchOption.TopDirectoryOnly)
        ' With no match the text box stays empty, and only the first match is loaded.
        If asPrg.Length > 0 AndAlso clsFU.FileExists((asPrg(0))) Then
            rtx_info.LoadFile((asPrg(0)), RichTextBoxStreamType.PlainText)
        End If
    End Sub


    Private Sub lbl_url_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lbl_url1.LinkClicked, lbl_url.LinkClicked
        ' Both link labels share this handler, so the clicked label's own Text is what gets
        ' opened.
        Call OpenDocument(sender.Text, "")
    End Sub


End Class
