''' <summary>The ConfigMgr console id that SendInformation sends to the licensing service.</summary>
Public Class ConsoleIdTests
    <Fact>
    Public Sub SendInformation_SendsTheSupportIdOfTheLocalSite()
        ' wmi:=True copies the WMI library beside the test executable for this child only, so the
        ' program can create the locator. The test without WMI therefore sees none.
        If Not InChild(Me, "", wmi:=True) Then Return
        ' The local site is T01, and only the row whose site code equals T01 should be chosen. A
        ' wrong filter would return OTHER-ID instead.
        IO.File.WriteAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SmsProvider.txt"),
                             "SiteCode=T01" & vbLf & "T02,OTHER-ID" & vbLf & "T01,TEST-ID-42" & vbLf)
        Assert.Equal("TEST-ID-42", SentConsoleId())
    End Sub

    <Fact>
    Public Sub SendInformation_WithoutWmi_SendsZero()
        If Not InChild(Me, "") Then Return
        Assert.Equal("0", SentConsoleId())
    End Sub

    Private Shared Function SentConsoleId() As String
        ' This sets the log path field first, because LogFile reads it to take the mark before
        ' SendInformation appends.
        PelviVan.WorkingCode.GetLogFilePath()
        Dim mark = If(IO.File.Exists(LogFile()), New IO.FileInfo(LogFile()).Length, 0L)
        Dim key = Product("Console Product")
        key.SetValue("CompanyName", "Acme Corp")
        key.SetValue("Version", "1.0.0.0")
        Answer(Function(f) TypeOf f Is PelviVan.frmPopUp AndAlso Click(f, "OK"))
        SetField("msProduct", "Console Product")
        CallMember("SendInformation")
        ' This reads only the log text written after the mark and extracts the value between
        ' "...ConsoleID: " and "]LOG".
        Return Text.RegularExpressions.Regex.Match(LogFrom(mark), "\.\.\.ConsoleID: ([^\]]*)\]LOG").Groups(1).Value
    End Function
End Class
