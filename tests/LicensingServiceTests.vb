''' <summary>The jobs that go through the licensing web service, against its stand-in.</summary>
Public Class LicensingServiceTests
    ''' <summary>
    ''' This writes the service product's key as a site server with a company and key. Passing a
    ''' version also sets RingCode to Fast, which the version check sends along.
    ''' </summary>
    Private Shared Sub StoreServiceKey(Optional version As String = Nothing)
        Dim key = Product("Ralrato Service")
        key.SetValue("SiteServer", "True")
        key.SetValue("CompanyName", "Acme Corp")
        key.SetValue("LicenseKey", "K-1")
        If version IsNot Nothing Then key.SetValue("Version", version) : key.SetValue("RingCode", "Fast")
    End Sub

    <Fact>
    Public Sub CheckNow_WithAStoredKey_EndsInTheRefusal()
        If Not InChild(Me, "/CheckNow") Then Return
        StoreServiceKey()
        Dim message As String = Nothing
        Answer(ReadMessage(Sub(m) message = m))

        PelviVan.WorkingCode.Main()

        ' The service under stubs answers every GetLicensingInfo with this ProductName text.
        ' Seeing it in the message box shows that the reply was read and shown.
        Assert.Equal("License Key is inactive", message)
    End Sub

    <Fact>
    Public Sub CheckNow_WithTheServiceUnreachable_ShowsTheWebserverUnavailableText()
        ' FreePort returns a port that was free a moment ago and has no listener, so every service
        ' call fails to connect.
        If Not InChild(Me, "/CheckNow", url:="http://127.0.0.1:" & FreePort() & "/ESInfo.svc") Then Return
        StoreServiceKey("1.0.0.0")
        PelviVan.GlobalVariables.gbRenewal = True
        Dim message As String = Nothing
        Answer(ReadMessage(Sub(m) message = m))

        PelviVan.WorkingCode.Main()

        ' The expected text names a fixed address taken from the program, not the local URL on
        ' which the call actually failed.
        Assert.Equal("The Ralrato webserver (https://licensing.example/Info/ESInfo.svc) is not available at this time. Please try again.", message)
    End Sub

    <Fact>
    Public Sub ProcessProduct_StoresTheKey_ShowsTheRenewal_AndUninstallsTheExpiredProduct()
        If Not InChild(Me, "") Then Return
        ' This sets the log path before ProcessProduct runs, which relies on it.
        PelviVan.WorkingCode.GetLogFilePath()
        ' These globals are what ProcessProduct stores under a product key that has no key yet, as
        ' the first assertion shows.
        PelviVan.GlobalVariables.gsLK = "K-1"
        PelviVan.GlobalVariables.gsCompany = "Acme Corp"
        Dim popups As New List(Of String)
        Dim renewal = Function(f As Form)
                          If TypeOf f IsNot PelviVan.frmPopUp Then Return False
                          Dim popup = CType(f, PelviVan.frmPopUp)
                          popups.Add(popup.lblText.Text & If(popup.picWarning.Visible And Not popup.picInfo.Visible, " (warning)", ""))
                          Return Click(f, "OK")
                      End Function
        ' Two popup steps are registered, but only the last popup's text is checked. The suffix "
        ' (warning)" is added when the warning picture is visible and the info picture is not.
        Answer(renewal, renewal)

        SetField("msProduct", "New Product")
        CallMember("ProcessProduct")
        Dim newKey = Product("New Product")
        Assert.Equal({"0.0.0.0", "Slow", "K-1", "Acme Corp"}, {"Version", "RingCode", "LicenseKey", "CompanyName"}.Select(Function(n) newKey.GetValue(n)))

        Dim sDir = NewFolder()
        Dim sPath = IO.Path.Combine(sDir, "Installed")
        ' Mono turns the backslashes of the uninstaller's path into slashes when it starts it.
        Dim sUninstall = IO.Path.Combine(IO.Directory.CreateDirectory(IO.Path.Combine(sPath, "Setup")).FullName, "WIR_Uninstall")
        ' The script writes its arguments into a file named ran, which shows both that the
        ' uninstaller started and which switch it received.
        IO.File.WriteAllText(sUninstall, "#!/bin/sh" & vbLf & "echo ""$@"" > """ & sDir & "/ran""" & vbLf)
        ' The script is made executable so Process.Start can run it under Mono.
        Process.Start("chmod", "+x """ & sUninstall & """").WaitForExit()
        Dim key = Product("Old Product")
        key.SetValue("CompanyName", "Acme Corp")
        key.SetValue("LicenseKey", "K-OLD")
        key.SetValue("Version", "1.0.0.0")
        key.SetValue("RingCode", "Fast")
        key.SetValue("Path", sPath)
        SetField("msProduct", "Old Product")
        ' The service reports LKType 2 with an expiry in the past, so this product counts as
        ' expired. The renewal text is shown, Renewal becomes Expired, and LicenseKey changes from
        ' K-OLD to the global K-1.
        CallMember("ProcessProduct")

        Assert.Equal("The license of Acme Corp for Old Product has expired. (warning)", popups.Last())
        Assert.Equal({"Expired", "2", "K-1"}, {"Renewal", "LKType", "LicenseKey"}.Select(Function(n) key.GetValue(n)))
        ' LKExpiry is stored as text, and CDate reads the service's yyyy-MM-dd HH:mm:ss form.
        Assert.True(CDate(key.GetValue("LKExpiry")) < Now)
        Dim sRan = IO.Path.Combine(sDir, "ran")
        ' The uninstaller runs in a separate process, so the test polls up to 50 times at 100 ms,
        ' about five seconds, for the file to gain content.
        For i = 1 To 50
            If IO.File.Exists(sRan) AndAlso IO.File.ReadAllText(sRan) <> "" Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal("/Silent", IO.File.ReadAllText(sRan).Trim())
    End Sub

    <Fact>
    Public Sub CheckNow_WithAnOlderVersion_ShowsTheNewVersion_AndDownloadsIt()
        If Not InChild(Me, "/CheckNow") Then Return
        StoreServiceKey("1.0.0.0")
        PelviVan.GlobalVariables.gbRenewal = True
        Dim sFile = IO.Path.Combine(NewFolder(), "Setup.msi")
        Dim shown As String = Nothing, description As String = Nothing
        Dim progress = 0
        Answer(Function(f)
                   If TypeOf f IsNot PelviVan.frmPopUp Then Return False
                   Dim popup = CType(f, PelviVan.frmPopUp)
                   ' With Booleans, And evaluates both sides and gives True only when both the
                   ' info picture and the Download button are visible.
                   shown = popup.lblText.Text & "|" & popup.lnklblURL.Text & "|" & (popup.picInfo.Visible And popup.btnDownload.Visible)
                   Return Click(f, "Description...")
               End Function,
               ReadMessage(Sub(m) description = m),
               Function(f) TypeOf f Is PelviVan.frmPopUp AndAlso Click(f, "Download"),
               Function(f) ChooseFile(f, sFile, "Save"),
               Function(f)
                   If TypeOf f IsNot PelviVan.frmPopUp Then Return False
                   Dim popup = CType(f, PelviVan.frmPopUp)
                   ' This keeps the highest value seen across ticks. The range 1 to 100 only
                   ' requires the bar to have moved, since the service sends its file in ten
                   ' 100,000-byte pieces a tenth of a second apart.
                   progress = Math.Max(progress, popup.prgBar.Value)
                   ' This step stays active, sampling on each tick, until the text reads "Download
                   ' complete."
                   Return popup.lblText.Text = "Download complete." AndAlso Click(f, "OK")
               End Function)

        PelviVan.WorkingCode.Main()

        Assert.Matches("^A new version of Ralrato Service is available: 2\.0\.0\.0\|http://127\.0\.0\.1:\d+/Setup_2\.0\.0\.0\.msi\|True$", shown)
        Assert.Equal("Version 2.0.0.0 of Ralrato Service for the Fast ring.", description)
        Assert.InRange(progress, 1, 100)
        ' The service's file is 1,000,000 bytes, so an exact length shows the whole download
        ' reached disk.
        Assert.Equal(1000000, New IO.FileInfo(sFile).Length)
    End Sub

    <Fact>
    Public Sub CheckNow_WhenTheDownloadFails_SaysSoInsteadOfComplete()
        If Not InChild(Me, "/CheckNow") Then Return
        StoreServiceKey("1.0.0.0")
        PelviVan.GlobalVariables.gbRenewal = True
        Dim shown As String = Nothing
        Answer(Function(f)
                   If TypeOf f IsNot PelviVan.frmPopUp Then Return False
                   ' The download's server is unreachable by the time the user clicks Download.
                   CType(f, PelviVan.frmPopUp).lnklblURL.Text = "http://127.0.0.1:" & FreePort() & "/Setup_2.0.0.0.msi"
                   ' The version check itself succeeded; only the download then connects to a port
                   ' with no listener.
                   Return Click(f, "Download")
               End Function,
               Function(f) ChooseFile(f, IO.Path.Combine(NewFolder(), "Setup.msi"), "Save"),
               Function(f)
                   If TypeOf f IsNot PelviVan.frmPopUp Then Return False
                   Dim popup = CType(f, PelviVan.frmPopUp)
                   ' This skips any status shown while the progress bar is visible, so only the
                   ' final "Download ..." text is taken.
                   If popup.prgBar.Visible OrElse Not popup.lblText.Text.StartsWith("Download ") Then Return False
                   shown = popup.lblText.Text
                   Return Click(f, "OK")
               End Function)

        PelviVan.WorkingCode.Main()

        ' The assertion uses StartsWith because the failure text goes on with the error's own
        ' message.
        Assert.StartsWith("Download failed: ", shown)
    End Sub

    <Fact>
    Public Sub LKExpired_FollowsTheKeyTypeAndItsGracePeriod()
        If Not InChild(Me, "") Then Return
        PelviVan.WorkingCode.GetLogFilePath()
        SetField("msProduct", "Expiry")
        ' Each call rewrites the product's LKType and LKExpiry, then calls LKExpired, which reads
        ' them for the product named in msProduct.
        Dim expired = Function(type As String, expiry As String)
                          Product("Expiry").SetValue("LKType", type)
                          Product("Expiry").SetValue("LKExpiry", expiry)
                          Return CBool(CallMember("LKExpired"))
                      End Function
        ' A type 2 key is expired once its date has passed, even by a minute. A future date or
        ' text that is not a date does not count as expired.
        Assert.True(expired("2", Now.AddMinutes(-1).ToString()))
        Assert.False(expired("2", Now.AddDays(1).ToString()))
        Assert.False(expired("2", "no date"))
        ' A type 3 key has a grace period: six days past is still valid and eight days past is
        ' expired, so the cut-off lies between.
        Assert.False(expired("3", Now.AddDays(-6).ToString()))
        Assert.True(expired("3", Now.AddDays(-8).ToString()))
        ' A type 1 key is not treated as expired even thirty days after its date.
        Assert.False(expired("1", Now.AddDays(-30).ToString()))
    End Sub
End Class
