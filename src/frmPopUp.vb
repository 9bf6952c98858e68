' Shows a notification pop-up built from the shared title, text, URL and description values and
' placed in the screen's bottom-right corner. When a URL is present, both the link and the
' download button open a save dialog prefilled with the URL's last path segment. The chosen file
' is then fetched by an asynchronous WebClient download, whose progress events drive the progress
' bar. On completion the client is disposed, the bar is hidden and reset, and the text label
' reports success or failure.
Imports System.ComponentModel
Imports System.Net
Imports System.Windows.Forms

Public Class frmPopUp
    ''' <summary>
    ''' WithEvents binds the progress handler through Handles, while the completion handler is
    ''' attached with AddHandler each time a new client is created.
    ''' </summary>
    Public WithEvents moWebClient As WebClient

    Private Sub frmPopup_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            AddLine("Loading Popup", 1)

            lblText.Text = gsText
            Me.Text = gsTitle
            ' Only a non-empty URL shows the download button; its trimmed form becomes the link
            ' text that DownloadFile later reads as the source.
            If gsURL <> "" Then
                lnklblURL.Text = gsURL.Trim
                btnDownload.Visible = True
            Else
                btnDownload.Visible = False
            End If
            Me.WindowState = FormWindowState.Normal
            ' StartPosition is Manual, so this puts the form in the bottom-right corner of the
            ' primary working area; e.g. area right edge 1920, form width 478 gives X 1442.
            Me.Location = New Point(Screen.PrimaryScreen.WorkingArea.Right - Me.Width, Screen.PrimaryScreen.WorkingArea.Bottom - Me.Height)
        Catch ex As Exception
            AddLine("Error in Load PopUp: " & ex.Message, 3)
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        AddLine("...Popup read", 1)
        Me.Close()
    End Sub

    Private Sub lnklblURL_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnklblURL.LinkClicked
        DownloadFile()
    End Sub


    Private Sub moWebClient_DownloadProgressChanged(ByVal sender As Object, _
        ByVal e As System.Net.DownloadProgressChangedEventArgs) Handles moWebClient.DownloadProgressChanged
        ' WebClient raises this event through the synchronization context of the thread that
        ' started the download, here the UI thread, so the bar is updated directly.
        prgBar.Value = e.ProgressPercentage
    End Sub

    Private Sub OnDownloadComplete(ByVal sender As Object, ByVal e As AsyncCompletedEventArgs)
        ' The sender is the client created in DownloadFile, so each download's client is disposed
        ' here once it finishes.
        CType(sender, WebClient).Dispose()
        prgBar.Visible = False
        prgBar.Value = 0
        If e.Error IsNot Nothing Then
            AddLine("Error in Download new version: " & lnklblURL.Text & " error: " & e.Error.Message, 3)
            lblText.Text = "Download failed: " & e.Error.Message
        Else
            lblText.Text = "Download complete."
        End If
    End Sub

    Private Sub btnDescription_Click(sender As Object, e As EventArgs) Handles btnDescription.Click
        MsgBox(gsDescription, vbOKOnly, gsTitle)
    End Sub

    Private Sub DownloadFile()
        Dim sURL As String = lnklblURL.Text
        Dim sText As String = ""

        Dim dialog As New System.Windows.Forms.SaveFileDialog

        Try
            AddLine("Downloading File", 1)
            Cursor = Cursors.WaitCursor
            Me.Refresh()
            btnOK.Enabled = False

            sText = lnklblURL.Text
            ' For "a/b/setup.exe" the last "/" is at index 3, giving "setup.exe"; with no "/" the
            ' index is -1 and the whole text is kept.
            Dim iLastS As Integer = sText.LastIndexOf("/")
            sText = sText.Substring(iLastS + 1)

            dialog.FileName = sText
            If dialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                sText = dialog.FileName
            Else
                ' The Finally block only disposes the dialog, so each exit path restores the cursor
                ' and the OK button itself.
                Cursor = Cursors.Default
                btnOK.Enabled = True
                AddLine("Download cancelled", 1)
                Return
            End If


            prgBar.Visible = True

            ' A fresh client is needed for every download because the completion handler disposes
            ' the previous one.
            moWebClient = New System.Net.WebClient

            ' set the event procedure for completion
            AddHandler moWebClient.DownloadFileCompleted, AddressOf OnDownloadComplete

            ' start downloading to the specified location
            moWebClient.DownloadFileAsync(New Uri(sURL), sText)

            Cursor = Cursors.Default
            lblText.Text = "Downloading..."
            ' The OK button is re-enabled as soon as the download starts, not when it finishes.
            btnOK.Enabled = True
        Catch Ex As Exception
            AddLine("Error in Download new version: " & sURL & " error: " & Ex.Message, 3)
            Cursor = Cursors.Default
            btnOK.Enabled = True
        Finally
            ' Finally also runs on the cancel path's Return, so the dialog is disposed on every
            ' exit.
            dialog.Dispose()
        End Try
    End Sub

    Private Sub btnDownload_Click(sender As Object, e As EventArgs) Handles btnDownload.Click
        DownloadFile()
    End Sub

End Class
