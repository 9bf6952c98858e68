''' <summary>The license key: /UpdateLK with frmLK's Browse and Import, and /Licensing.</summary>
Public Class LicenseKeyTests
    <Fact>
    Public Sub UpdateLK_RefusesAFileWithoutKey_ThenImportsALicenseFile()
        ' Main blocks in modal forms, so the timer steps registered below answer each dialog in
        ' order while it runs.
        If Not InChild(Me, "/UpdateLK") Then Return
        Product("Ralrato Service").SetValue("SiteServer", "True")
        Dim sDir = NewFolder()
        ' This file has a Company line but no LicenseKey line, so the import must refuse it.
        IO.File.WriteAllText(IO.Path.Combine(sDir, "bad.lic"), "Company: Acme Corp" & vbCrLf & "Key: none")
        ' The trailing space checks trimming, because the assertion expects the key without it.
        IO.File.WriteAllText(IO.Path.Combine(sDir, "good.lic"), "Company: Acme Corp" & vbCrLf & "LicenseKey: AB12-CD34 " & vbCrLf)
        Dim messages As New List(Of String)
        ' This step is shared by both message boxes. The first message is the invalid-key question
        ' and is answered Yes to choose another file; any later message is answered OK. Forms that
        ' are not message boxes are skipped.
        Dim question = Function(f As Form)
                           If MessageText(f) Is Nothing Then Return False
                           messages.Add(MessageText(f))
                           Return Click(f, If(messages.Count = 1, "Yes", "OK"))
                       End Function
        ' Each step waits until the newest open form suits it. The Import steps also wait until
        ' txtKey ends with the chosen file name, so Import cannot be clicked before the file
        ' dialog has filled the box.
        Answer(Function(f) TypeOf f Is PelviVan.frmLK AndAlso Click(f, "Browse"),
               Function(f) ChooseFile(f, IO.Path.Combine(sDir, "bad.lic"), "Open"),
               Function(f) TypeOf f Is PelviVan.frmLK AndAlso CType(f, PelviVan.frmLK).txtKey.Text.EndsWith("bad.lic") AndAlso Click(f, "Import"),
               question,
               Function(f) TypeOf f Is PelviVan.frmLK AndAlso Click(f, "Browse"),
               Function(f) ChooseFile(f, IO.Path.Combine(sDir, "good.lic"), "Open"),
               Function(f) TypeOf f Is PelviVan.frmLK AndAlso CType(f, PelviVan.frmLK).txtKey.Text.EndsWith("good.lic") AndAlso Click(f, "Import"),
               question)

        PelviVan.WorkingCode.Main()

        Assert.Equal({"The License Key selected is invalid. Would you like to select another key?", "License Key has been imported successfully"}, messages)
        Assert.Equal("Acme Corp", Product("Ralrato Service").GetValue("CompanyName"))
        Assert.Equal("AB12-CD34", Product("Ralrato Service").GetValue("LicenseKey"))
    End Sub

    <Fact>
    Public Sub Licensing_CopiesAKeyFoundUnderASecondaryProduct()
        If Not InChild(Me, "/Licensing") Then Return
        ' The service product has no key of its own, so /Licensing must find this one under
        ' another product and copy both values across.
        Product("Warranty Information Reporting").SetValue("LicenseKey", "WIR-KEY")
        Product("Warranty Information Reporting").SetValue("CompanyName", "Acme Corp")
        Dim forms As New List(Of Form)
        ' Any form that appears is recorded and closed, so a wrongly shown dialog fails the Empty
        ' assertion instead of leaving Main waiting.
        Answer(Function(f)
                   forms.Add(f)
                   Return f.BeginInvoke(Sub() f.Close()) IsNot Nothing
               End Function)

        PelviVan.WorkingCode.Main()

        Assert.Empty(forms)
        Assert.Equal("WIR-KEY", Product("Ralrato Service").GetValue("LicenseKey"))
        Assert.Equal("Acme Corp", Product("Ralrato Service").GetValue("CompanyName"))
    End Sub

    <Fact>
    Public Sub Licensing_WithNoKeyAnywhere_OpensTheLicenseKeyForm()
        If Not InChild(Me, "/Licensing") Then Return
        Product("Ralrato Service").SetValue("SiteServer", "True")
        ' An empty LicenseKey under another product counts as no key, so the license key form has
        ' to open.
        Product("Ralrato Reporting").SetValue("LicenseKey", "")
        Dim shown = False
        Answer(Function(f)
                   shown = TypeOf f Is PelviVan.frmLK
                   Return f.BeginInvoke(Sub() f.Close()) IsNot Nothing
               End Function)

        PelviVan.WorkingCode.Main()

        Assert.True(shown)
        ' This expects Null rather than an empty string: closing the form without importing leaves
        ' the value absent.
        Assert.Null(Product("Ralrato Service").GetValue("LicenseKey"))
    End Sub
End Class
