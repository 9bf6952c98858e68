' Stand-in for the vendor's licensing web service, which cannot be had here. It is a licence
' server, so it refuses every key: GetLicensingInfo answers "License Key is inactive" and
' CheckInformation answers an LKType 2 key whose LKExpiry has already passed. It answers the SOAP
' 1.1 calls of PelviVan.ESInfo and PelviVan.ESInfo_WIRO on 127.0.0.1, and serves the download
' that GetVersionText offers. Start: mono LicensingService.exe <port> <newest version>
Module LicensingService
    Dim Ns As XNamespace
    ReadOnly Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    Dim moNewest As Version
    Dim msDownload As String

    Sub Main(args As String())
        moNewest = New Version(If(args.Length > 1, args(1), "1.0.0.0"))
        msDownload = IO.Path.Combine(IO.Path.GetTempPath(), "Setup_" & moNewest.ToString & ".msi")
        IO.File.WriteAllBytes(msDownload, Text.Encoding.ASCII.GetBytes(StrDup(1000000, "S")))
        Dim listener As New Net.HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("Licensing stand-in on port " & args(0) & ", newest version " & moNewest.ToString)
        Do
            Dim ctx = listener.GetContext()
            Try
                Answer(ctx)
            Catch ex As Exception
                Console.WriteLine("Bad request: " & ex.Message)
                ctx.Response.StatusCode = 500
            End Try
            ctx.Response.Close()
        Loop
    End Sub

    Private Sub Answer(ctx As Net.HttpListenerContext)
        Dim bytes As Byte()
        If ctx.Request.HttpMethod = "GET" Then
            bytes = IO.File.ReadAllBytes(msDownload)
            ctx.Response.ContentType = "application/octet-stream"
        Else
            Dim op = XDocument.Load(ctx.Request.InputStream).Descendants(Soap + "Body").Elements().First()
            Ns = op.Name.Namespace
            Dim value = Function(name As String) op.Descendants().Where(Function(e) e.Name.LocalName = name).Select(Function(e) e.Value).FirstOrDefault()
            Console.WriteLine(op.Name.LocalName & " for " & value("Product") & " " & value("CompanyName"))
            Dim result As New XElement(Ns + (op.Name.LocalName & "Result"))
            Select Case op.Name.LocalName
                Case "GetLicensingInfo"
                    result.Add(New XElement(Ns + "LicensingInfo", Fields("ProductName", "License Key is inactive", "LK", value("LK"),
                                                                      "FullNames", "", "ExpiryDate", Past())))
                Case "CheckInformation"
                    result.Add(Fields("LKExpiry", Past(), "LKType", "2", "PopUpRequired", "true"))
                Case "GetRenewalText"
                    result.Add(Fields("Text", "The license of " & value("CompanyName") & " for " & value("Product") & " has expired.",
                                      "Title", "License renewal"))
                Case "GetVersionText"
                    Dim installed As Version = Nothing
                    If Version.TryParse(value("Version"), installed) AndAlso installed >= moNewest Then
                        result.Add(Fields("Description", "", "Text", "", "Title", "", "URL", ""))
                    Else
                        result.Add(Fields("Description", "Version " & moNewest.ToString & " of " & value("Product") & " for the " & value("RingCode") & " ring.",
                                          "Text", "A new version of " & value("Product") & " is available: " & moNewest.ToString,
                                          "Title", "New version", "URL", "http://" & ctx.Request.Url.Authority & "/" & IO.Path.GetFileName(msDownload)))
                    End If
                Case Else
                    Throw New NotSupportedException(op.Name.LocalName)
            End Select
            Dim envelope As New XElement(Soap + "Envelope", New XElement(Soap + "Body", New XElement(Ns + (op.Name.LocalName & "Response"), result)))
            bytes = Text.Encoding.UTF8.GetBytes(envelope.ToString())
            ctx.Response.ContentType = "text/xml; charset=utf-8"
        End If
        ctx.Response.ContentLength64 = bytes.Length
        ' The download comes in ten parts a tenth of a second apart, as over a slow line.
        For i = 0 To bytes.Length - 1 Step 100000
            ctx.Response.OutputStream.Write(bytes, i, Math.Min(100000, bytes.Length - i))
            If ctx.Request.HttpMethod = "GET" Then Threading.Thread.Sleep(100)
        Next
    End Sub

    ''' <summary>A moment before the request came, in a form that IsDate reads.</summary>
    Private Function Past() As String
        Return Date.Now.AddDays(-1).ToString("yyyy-MM-dd HH:mm:ss")
    End Function

    Private Function Fields(ParamArray pairs() As String) As XElement()
        Return Enumerable.Range(0, pairs.Length \ 2).Select(Function(i) New XElement(Ns + pairs(2 * i), pairs(2 * i + 1))).ToArray()
    End Function
End Module
