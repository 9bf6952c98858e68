' Stand-in for WMI (the "WbemScripting.SWbemLocator" and "WScript.NetWork" objects) and the
' ConfigMgr SMS provider behind it, which cannot be had here. CreateObject finds these classes by
' their ProgId in Wmi.dll beside PelviVan.exe. The site and its SMS_Identification rows come from
' SmsProvider.txt beside Wmi.dll.
<ProgId("WbemScripting.SWbemLocator")>
Public Class SWbemLocator
    Public ReadOnly Property Security_ As New SWbemSecurity

    Public Function ConnectServer(Optional strServer As String = "", Optional strNamespace As String = "",
                                  Optional strUser As String = "", Optional strPassword As String = "") As SWbemServices
        Return New SWbemServices
    End Function
End Class

Public Class SWbemSecurity
    Public Property AuthenticationLevel As Integer
End Class

''' <summary>A connection to the SMS provider's namespace.</summary>
Public Class SWbemServices
    Private ReadOnly msLines As String() = ReadData()

    ''' <summary>SMS_ProviderLocation: the provider of the local site, when the data names one.</summary>
    Public Function InstancesOf(strClass As String) As List(Of SMSProviderLocation)
        Return (From l In msLines Where strClass = "SMS_ProviderLocation" AndAlso l.StartsWith("SiteCode=")
                Select New SMSProviderLocation With {.SiteCode = l.Substring(9).Trim()}).ToList()
    End Function

    ''' <summary>SMS_Identification rows whose ThisSiteCode equals the one in the WQL query.</summary>
    Public Function ExecQuery(strQuery As String, Optional strQueryLanguage As String = "WQL", Optional iFlags As Integer = 0) As List(Of SMSIdentification)
        Dim m = Text.RegularExpressions.Regex.Match(strQuery, "FROM\s+SMS_Identification\s+WHERE\s+ThisSiteCode\s*=\s*'((?:[^'\\]|\\.)*)'", Text.RegularExpressions.RegexOptions.IgnoreCase)
        Dim sSiteCode = Text.RegularExpressions.Regex.Unescape(m.Groups(1).Value)
        Return (From l In msLines Let f = l.Split(","c) Where m.Success AndAlso f.Length = 2 AndAlso f(0).Trim() = sSiteCode
                Select New SMSIdentification With {.ThisSiteCode = f(0).Trim(), .SupportID = f(1).Trim()}).ToList()
    End Function

    Private Shared Function ReadData() As String()
        Dim sFile = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(SWbemServices).Assembly.Location), "SmsProvider.txt")
        If Not IO.File.Exists(sFile) Then Return New String() {}
        Return IO.File.ReadAllLines(sFile).Where(Function(l) l <> "" AndAlso Not l.StartsWith("#")).ToArray()
    End Function
End Class

Public Class SMSProviderLocation
    Public ReadOnly Property ProviderForLocalSite As Boolean = True
    Public ReadOnly Property Machine As String = Environment.MachineName
    Public Property SiteCode As String
End Class

Public Class SMSIdentification
    Public Property ThisSiteCode As String
    Public Property SupportID As String
End Class

<ProgId("WScript.NetWork")>
Public Class WshNetwork
    Public ReadOnly Property ComputerName As String = Environment.MachineName
End Class
