''' <summary>
''' Asks for the Site Server name. OK refuses empty text, passes the name to AddToRegistry and
''' stores it in gsSiteServerName, then closes; Cancel closes without saving.
''' </summary>
Public Class frmSiteServer

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If txtSiteServer.Text = "" Then
            MsgBox("Please enter your Site Server name")
            Return
        End If
        AddToRegistry("Ralrato Service", "SiteServerName", txtSiteServer.Text)
        gsSiteServerName = txtSiteServer.Text
        Me.Close()
    End Sub
End Class
