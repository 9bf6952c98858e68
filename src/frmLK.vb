''' <summary>
''' A Windows form that imports a license key from a chosen .lic file. Loading it runs
''' WorkingCode.CheckSiteServer first. Browse places the selected file path in txtKey. Import sets
''' TLS 1.2, then lets WorkingCode.ReadLicenseFile decide whether the key is valid. A valid key is
''' written to the registry under "Ralrato Service", and the application then exits.
''' </summary>
Public Class frmLK
    Private Sub frmLK_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '----------------------------------------------[Check Site Server]
        WorkingCode.CheckSiteServer()
        '----------------------------------------------[Check Site Server]
    End Sub
    Private Sub cmdBrowse_Click(sender As Object, e As EventArgs) Handles cmdBrowse.Click
        Dim ofd As New OpenFileDialog
        ofd.Title = "Select the Ralrato .lic file the contains the License Key."
        ofd.Filter = "(*.lic)|*.lic"
        Dim sFile As String
        If ofd.ShowDialog = DialogResult.OK Then
            sFile = ofd.FileName

            ' A cancelled dialog or a missing file leaves txtKey's previous text unchanged.
            If My.Computer.FileSystem.FileExists(sFile) Then
                txtKey.Text = sFile
            End If

        End If
    End Sub

    Private Sub btnImport_Click(sender As Object, e As EventArgs) Handles btnImport.Click
        Try
            '----------------------------------------------[Enable TLS protocol]
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            '----------------------------------------------[Enable TLS protocol]

            WorkingCode.AddLine("Reading License File", 1)
            If WorkingCode.ReadLicenseFile Then
                WorkingCode.UpdateLKInRegistry("Ralrato Service")
                MsgBox("License Key has been imported successfully")
                WorkingCode.AddLine("License Key has been imported successfully", 1)
                Application.Exit()
            Else
                ' Answering Yes keeps the form open so another file can be chosen.
                If MsgBox("The License Key selected is invalid. Would you like to select another key?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                    Application.Exit()
                End If
            End If

        Catch ex As Exception
            ' The exception is only logged at level 3, and the form stays open.
            WorkingCode.AddLine("Error in importing the License Key: " & ex.Message, 3)
        End Try
    End Sub
End Class
