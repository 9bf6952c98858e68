''' <summary>The site-server check and the log.</summary>
Public Class SiteServerAndLogTests
    <Fact>
    Public Sub CheckSiteServer_FromSmsSetup_FromTheForm_ThenFromTheStoredValue()
        If Not InChild(Me, "") Then Return
        PelviVan.WorkingCode.GetLogFilePath()
        ' Setup Type 1 under the SMS key makes CheckSiteServer return True and store "True" as
        ' SiteServer.
        Dim setup = Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\SMS\Setup")
        setup.SetValue("Type", 1)
        Assert.True(PelviVan.WorkingCode.CheckSiteServer())
        Assert.Equal("True", Product("Ralrato Service").GetValue("SiteServer"))

        ' No SMS setup and nothing stored: the form asks, and refuses an empty box.
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Microsoft\SMS")
        Registry.LocalMachine.DeleteSubKeyTree("Software\Ralrato")
        Dim refusal As String = Nothing
        ' The first handler presses OK on the still-empty box, ReadMessage captures the refusal
        ' text, and the third handler fills in SRV01 before pressing OK.
        Answer(Function(f) TypeOf f Is PelviVan.frmSiteServer AndAlso Click(f, "OK"),
               ReadMessage(Sub(m) refusal = m),
               Function(f)
                   If TypeOf f IsNot PelviVan.frmSiteServer Then Return False
                   CType(f, PelviVan.frmSiteServer).txtSiteServer.Text = "SRV01"
                   Return Click(f, "OK")
               End Function)
        ' With no SMS setup, the form's answer gives False, stores "False" and keeps the typed
        ' name.
        Assert.False(PelviVan.WorkingCode.CheckSiteServer())
        Assert.Equal("Please enter your Site Server name", refusal)
        Assert.Equal("False", Product("Ralrato Service").GetValue("SiteServer"))
        Assert.Equal("SRV01", Product("Ralrato Service").GetValue("SiteServerName"))

        ' A later run: the stored "False" loads the site server's name.
        PelviVan.GlobalVariables.gsSiteServerName = Nothing
        Assert.False(PelviVan.WorkingCode.CheckSiteServer())
        Assert.Equal("SRV01", PelviVan.GlobalVariables.gsSiteServerName)
    End Sub

    <Fact>
    Public Sub AddLine_WritesTheConfigMgrLayout_AndRollsOverPast2000000Bytes()
        If Not InChild(Me, "") Then Return
        PelviVan.WorkingCode.GetLogFilePath()
        Dim sLog = LogFile()
        ' The backup path swaps the log's last character for "_", so "x.log" becomes "x.lo_".
        Dim sBackup = sLog.Substring(0, sLog.Length - 1) & "_"
        PelviVan.WorkingCode.AddLine("first", 2)
        ' The date is month-day-year without zero padding, and the type field echoes AddLine's
        ' second argument, here 2.
        Assert.Matches("^<!\[LOG\[first\]LOG\]!><time=""\d\d:\d\d:\d\d\.000\+240"" date=""" & Today.Month & "-" & Today.Day & "-" & Today.Year &
                       """ component=""[\w.]+"" context="""" type=""2"" thread=""0"" file="".+"">$", IO.File.ReadAllLines(sLog).Last())

        ' A stale backup proves that rollover replaces it.
        IO.File.WriteAllText(sBackup, "old backup")
        ' At exactly 2000000 bytes the new line is still appended before the whole file moves to
        ' the backup, leaving no log.
        IO.File.WriteAllText(sLog, New String("x"c, 2000000))
        PelviVan.WorkingCode.AddLine("over the limit", 1)
        Assert.False(IO.File.Exists(sLog))
        Assert.StartsWith(New String("x"c, 2000000) & "<![LOG[over the limit]LOG]!>", IO.File.ReadAllText(sBackup))
        ' The next line starts a fresh log.
        PelviVan.WorkingCode.AddLine("next", 1)
        Assert.StartsWith("<![LOG[next]LOG]!>", IO.File.ReadAllText(sLog))
    End Sub
End Class
