' Checks product licenses against a web service, records the results in HKLM, shows dialogs, and
' launches an uninstaller when a stored license date has passed; every step writes to a log file
' in the temp directory. Main sets the log path, reads the user name and writes a banner, then
' picks a path from the command-line switches: check for a license key, show frmLK, or run
' CheckNow. CheckNow calls CheckSiteServer, asks the service for licensing info, and runs
' ProcessProduct for each product it returns. ProcessProduct runs SendInformation, which may lead
' to GetTextToBeDisplayed, and then runs LKExpired and possibly RunUninstall. The methods hand
' data to each other through module fields (msProduct, msError, mbSiteServer, msSiteCode, msDir)
' and through the gs/gb globals, so msProduct and gsLK must be set before a product is processed.
' The methods whose names end in "2" repeat this path with the ESInfo_WIRO types and take the
' product name as a parameter.
Imports System.IO
Imports Microsoft.Win32
Imports System.Net
Imports PelviVan.ESInfo_WIRO
Imports System.Diagnostics.Process
Imports System.Runtime.InteropServices
Module WorkingCode
    ''' <summary>
    ''' Path of the log file, set by FindTempDirectory. AddLine opens this path on every call, so
    ''' GetLogFilePath must run before the first AddLine.
    ''' </summary>
    Dim msLogFileName As String
    Dim msProduct As String
    ''' <summary>
    ''' Filled from the product's "Path" registry value by GetDirectoryPath. RunUninstall then
    ''' appends the uninstaller's relative path to it, so the field holds a full file path after a
    ''' launch.
    ''' </summary>
    Dim msDir As String
    Dim msVersion As String = My.Application.Info.Version.ToString
    ''' <summary>
    ''' Status that ErrorCollections or an expiry entry in CheckNow writes and ErrorCodeCheck reads.
    ''' If nothing sets it, the user sees the up-to-date message.
    ''' </summary>
    Dim msError As String = ""
    ''' <summary>
    ''' Raw text from Command(). The switches are found with Contains, so a switch matches anywhere
    ''' in the line, even inside a longer argument.
    ''' </summary>
    Dim msCommandLine As String
    Dim msCurrentUser As String
    ''' <summary>
    ''' True when this machine is detected or recorded as a site server. GetVersionText reads the
    ''' local registry when it is True and the remote registry of gsSiteServerName when it is False.
    ''' </summary>
    Dim mbSiteServer As Boolean
    ''' <summary>
    ''' Late-bound WMI connection returned by ConnectToWMI. It holds an empty string when the
    ''' connection fails.
    ''' </summary>
    Dim moWQLConnection As Object

    ''' <summary>
    ''' Filled with AddRange, which appends, so the list grows if CheckNow runs again in the same
    ''' process.
    ''' </summary>
    Dim moProductList As New List(Of PelviVan.ESInfo.LicensingInfo)
    Dim moESCompanyInfo As New PelviVan.ESInfo.CompanyInput()

    ''' <summary>
    ''' Separate service client with its own input and list (the fields below). The CheckNow2 path
    ''' uses these, while the CheckNow path uses goESInfoService.
    ''' </summary>
    Dim moESInfoService As New PelviVan.ESInfo_WIRO.BasicHttpBinding_IESInfo()

    Dim mbPopUpLaunched As Boolean = False
    Dim moESCompanyInfo1 As New PelviVan.ESInfo_WIRO.CompanyInput()
    Dim moProductList1 As New List(Of PelviVan.ESInfo_WIRO.LicensingInfo)
    ''' <summary>
    ''' Set by ConnectToWMI when it finds the provider for the local site. GetConsoleID calls
    ''' ConnectToWMI first, so this field is filled before it is used in the WQL filter.
    ''' </summary>
    Dim msSiteCode As String

    ''' <summary>
    ''' The order matters: the log path must exist before AddLine writes, and the user name must be
    ''' read before the banner prints it.
    ''' </summary>
    Sub Main()
        GetLogFilePath()
        GetCurrentUser()
        AddIntroToLogFile()
        msCommandLine = Command()
        AddLine("CommandLine: " + msCommandLine, 1)
        ' "/Licensing" is tested first, so a command line with both switches runs only the
        ' license-key check. With no known switch, the full check runs.
        If msCommandLine.Contains("/Licensing") Then
            CheckForLicenseKey()
        ElseIf msCommandLine.Contains("/UpdateLK") Then
            frmLK.ShowDialog()
        Else
            CheckNow()

        End If

    End Sub
    Public Sub GetLogFilePath()
        ' Does nothing but delegate. The log file name comes from the temp directory that
        ' FindTempDirectory finds.
        FindTempDirectory()

    End Sub
    Public Sub GetCurrentUser()
        Try
            ' GetUserNameA writes a null-terminated ANSI name into this 50-character buffer. The
            ' text before the first null is kept.
            msCurrentUser = New String(" ", 50)
            GetUserName(msCurrentUser, 50)
            ' If no null is present, IndexOf returns -1 and Substring throws. The handler logs it,
            ' and msCurrentUser keeps the padded buffer.
            msCurrentUser = msCurrentUser.Substring(0, msCurrentUser.IndexOf(ControlChars.NullChar))
        Catch ex As Exception
            AddLine("Error Handler Triggered in GetCurrentUser", 3)
        End Try

    End Sub
    ''' <summary>
    ''' Writes a banner of type-1 lines. msCurrentUser must already be set, or the user line prints
    ''' the value left by GetCurrentUser.
    ''' </summary>
    Public Sub AddIntroToLogFile()
        AddLine("::::::::::::::::::::::::::::::::::", 1)
        AddLine("Ralrato Utility", 1)
        AddLine("Version: " & msVersion, 1)
        AddLine("Ralrato Inc.", 1)
        AddLine("Current User: " & msCurrentUser, 1)
        AddLine(" ", 1)
        AddLine("Date: " & Date.Now, 1)
        AddLine(" ", 1)
        AddLine("::::::::::::::::::::::::::::::::::", 1)
    End Sub
    ''' <summary>
    ''' Opens the log file for writing and closes it at once, only to test access. If that fails,
    ''' the log path is recomputed and a note about missing permissions is logged.
    ''' </summary>
    Private Sub CheckForDirectoryAccess()

        Try
            Dim oFS2 As FileStream = New FileStream(msLogFileName, FileMode.OpenOrCreate, FileAccess.Write)
            oFS2.Close()
        Catch ex As Exception
            FindTempDirectory()
            AddLine(" ", 1)
            AddLine("Current User does not have permissions to Local SMS Path.", 1)

        End Try
    End Sub
    ''' <summary>
    ''' GetTempFileName is used only for its directory. The loop walks back from the end to the last
    ''' backslash and removes it and everything after it. For "C:\T\tmp1.tmp" that leaves "C:\T". If
    ''' there is no backslash, the first character is left. The empty file that GetTempFileName
    ''' makes is deleted at once.
    ''' </summary>
    Private Sub FindTempDirectory()
        Dim sTempPath As String
        Dim sChar As String = ""
        Dim myDirpath As String
        Dim lLen, lRemove As Integer

        sTempPath = My.Computer.FileSystem.GetTempFileName
        File.Delete(sTempPath)

        lLen = sTempPath.Length

        lRemove = 0

        Do Until sChar = "\" Or lLen = 1
            lLen = lLen - 1
            sChar = sTempPath.Substring(lLen, 1)
            lRemove = lRemove + 1
        Loop

        myDirpath = sTempPath.Remove(lLen, lRemove)

        ' The name is fixed inside the temp directory, so successive runs append to one file until
        ' CheckLogfile rolls it over.
        msLogFileName = myDirpath & "\PelviVan.log"

    End Sub
    '2 = warning
    '3=error
    Public Sub AddLine(Line As String, Type As Integer)
        ' OpenOrCreate together with the seek to the end below appends, so earlier lines are kept
        ' and a missing file is created.
        Dim oFS As FileStream = New FileStream(msLogFileName, FileMode.OpenOrCreate, FileAccess.Write)
        Dim oSW As StreamWriter = New StreamWriter(oFS)
        oSW.BaseStream.Seek(0, SeekOrigin.End)
        Dim component As String = My.Application.Info.AssemblyName
        Dim thread As String = "0"
        Dim file As String = My.Application.Info.DirectoryPath
        ' Rollover threshold in bytes, passed to CheckLogfile after each write, so the file can
        ' grow just past 2,000,000 bytes before it is renamed.
        Dim size As Integer = 2000000
        ' The message goes between "<![LOG[" and "]LOG]!>", followed by time, date, component,
        ' context, type, thread and file attributes. Hours, minutes and seconds are padded to two
        ' digits by Right("0" & n, 2): 9 gives "09" and 14 gives "14". The ".000+240" suffix is a
        ' fixed string.
        oSW.WriteLine("<![LOG[" & Line & "]LOG]!><time=""" & Right("0" & Hour(Now), 2) & ":" & Right("0" & Minute(Now), 2) & ":" & Right("0" & Second(Now), 2) & ".000+240" & """ date=""" & LogDate(Today) & """ component=""" & component & """ context=""" & "" & """ type=""" & Type & """ thread=""" & thread & """ file=""" & file & """>")
        oSW.Close()
        ' Runs after oSW.Close so the file is not held open when CheckLogfile renames it.
        CheckLogfile(size)

    End Sub
    Private Sub CheckLogfile(logsize As Long)
        Dim sLogFileName As String = msLogFileName
        Dim FilInf As FileInfo = New FileInfo(msLogFileName)
        ' FileInfo reads the length of the file just written. The rollover happens only when the
        ' length is strictly greater than the limit.
        If FilInf.Length > logsize Then

            ' Only one backup is kept. The last character of the name becomes "_", so
            ' "PelviVan.log" rolls to "PelviVan.lo_". The old backup is deleted first because
            ' MoveTo fails when the target exists, and FileInfo.Delete does nothing when the file
            ' is missing.
            sLogFileName = sLogFileName.Remove(sLogFileName.Length - 1) + "_"
            Call New FileInfo(sLogFileName).Delete()
            Dim FilInf2 As New FileInfo(msLogFileName)
            FilInf2.MoveTo(sLogFileName)
        End If
    End Sub
    ''' <summary>
    ''' Today is passed as a String and parsed back with CDate, so both steps use the current
    ''' culture. The result is month-day-year with no padding: month 3 and day 7 give "3-7-"
    ''' followed by the year.
    ''' </summary>
    Private Function LogDate(ByVal sDate As String) As String

        Dim sDay As String
        Dim sMonth As String
        Dim sYear As String
        sDay = DateAndTime.Day(CDate(sDate))
        sMonth = Month(CDate(sDate))
        sYear = Year(CDate(sDate))
        Return sMonth & "-" & sDay & "-" & sYear
    End Function
    ''' <summary>
    ''' A stored "SiteServer" value short-circuits the check. Without one, the machine is detected,
    ''' the user may be asked to pick a server, and the result is saved so the next run returns
    ''' early.
    ''' </summary>
    Public Function CheckSiteServer() As Boolean
        AddLine("Checking for Site Server", 1)


        Try
            Dim moRegKey1 As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Ralrato\Ralrato Service", False)
            ' If the key is missing, moRegKey1 is Nothing and this throws. The handler below then
            ' falls through to detection.
            Dim msValue As String = moRegKey1.GetValue("SiteServer")
            AddLine("Site Server: " & msValue, 1)
            ' Only the exact string "False" marks a remote site server and loads SiteServerName,
            ' which GetVersionText uses. Any other value counts as a site server.
            If msValue = "False" Then
                gsSiteServerName = moRegKey1.GetValue("SiteServerName")


                mbSiteServer = False
            Else

                mbSiteServer = True

            End If
            ' The String is converted to Boolean on return. A value that does not convert throws
            ' inside this Try and also falls through to detection.
            Return msValue
        Catch
            AddLine("Registry hasn't been setup", 1)
        End Try

        Try
            VerifySiteServer()
            If mbSiteServer = False Then
                ' When this machine is not a site server, frmSiteServer is shown modally before
                ' the result is saved.
                frmSiteServer.ShowDialog()

            End If

            ' Boolean.ToString gives "True" or "False", the same strings the comparison above
            ' expects on the next run.
            AddToRegistry("Ralrato Service", "SiteServer", mbSiteServer.ToString)
            Return mbSiteServer
        Catch ex As Exception
            AddLine("Error in Checking for Site Server: " & ex.Message, 1)
            Return False
        End Try

    End Function
    Private Sub GetTextToBeDisplayed()
        ' TLS 1.2 is set before any service call this path makes.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        AddLine("Display Text for Product: " & msProduct, 1)

        ' The product's registry key must exist. Version text is fetched only when GetRenewalText
        ' has set gbRenewal to True, which it does when the renewal text does not report expiry.
        If RegKeyExists() Then
            GetRenewalText()

            If gbRenewal = True Then
                GetVersionText()
            End If

        End If

    End Sub
    ''' <summary>
    ''' OpenSubKey returns Nothing for a missing key, and calling GetValue on it throws, which gives
    ''' False. An existing key without a CompanyName value still returns True, because GetValue
    ''' returns Nothing without throwing.
    ''' </summary>
    Private Function RegKeyExists() As Boolean
        Try
            Dim moRegKey1 As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Ralrato\" + msProduct, False)
            Dim sValue As String = moRegKey1.GetValue("CompanyName")
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    Private Sub GetRenewalText()
        ' Builds the renewal request from the product's CompanyName and LicenseKey values. The
        ' service returns the text and title for the pop-up.
        Dim moESRenewalInput As New PelviVan.ESInfo.CompanyInput()
        Dim moESCompanyOutput As New PelviVan.ESInfo.ES_ReturnInfo()

        AddLine("Getting Renewal Text", 1)

        Try
            Dim oRegKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Ralrato\" + msProduct, False)
            Dim sValue As String = oRegKey.GetValue("CompanyName")
            AddLine("...CompanyName: " + sValue, 1)
            moESRenewalInput.CompanyName = sValue
            sValue = oRegKey.GetValue("LicenseKey")
            ' An empty or missing key logs as empty, and any other value is masked.
            AddLine("...LicenseKey: " & If(sValue = "", "", "*****"), 1)
            moESRenewalInput.LK = sValue
            moESRenewalInput.Product = msProduct


            moESCompanyOutput = goESInfoService.GetRenewalText(moESRenewalInput)

            gsText = moESCompanyOutput.Text
            gsTitle = moESCompanyOutput.Title
            AddLine("...Renewal Info: " + gsText, 1)
            ' Text containing "expired." marks the product key as Expired and leaves gbRenewal
            ' False, so no version text follows. Any other text sets gbRenewal True.
            If gsText.Contains("expired.") Then
                ResetRegKeyToExpired()
            Else
                gbRenewal = True
            End If
            If gsText <> "" Then
                gbFormShowing = True
                ' Sets up the pop-up in warning mode, with the link and the description button
                ' hidden. GetVersionText sets the opposite before its own ShowDialog.
                frmPopUp.lnklblURL.Visible = False
                frmPopUp.picWarning.Visible = True
                frmPopUp.picInfo.Visible = False
                frmPopUp.btnDescription.Visible = False
                frmPopUp.ShowDialog()

            End If

        Catch ex As Exception
            AddLine("Error in GetRenewalText: " + ex.Message, 3)
            AddLine("HResult Code: " & ex.HResult.ToString, 3)
            ' Passes the message and the HResult so ErrorCollections can set msError for the
            ' message CheckIfRunByService may show later.
            Call ErrorCollections(ex.Message, ex.HResult.ToString)

        End Try


    End Sub
    Private Sub ResetRegKeyToExpired()
        AddLine("Resetting RegKey to Expired", 1)
        Try
            gbRenewal = False

            ' CreateSubKey through a writable handle on Software makes sure the product key
            ' exists, and opens it if it is already there. The key is then reopened writable to
            ' set the value.
            Dim ESKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software", True)
            ESKey.CreateSubKey("Ralrato\" & msProduct)
            ESKey.Close()
            Dim ESProduct As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Ralrato\" & msProduct, True)
            ESProduct.SetValue("Renewal", "Expired")


        Catch ex As Exception
            ' Permission failures are recognized by the English message text. Any other message
            ' goes to the generic error line.
            If ex.Message.Contains("Requested registry access is not allowed") Then
                AddLine("The user does not have the required privleges.", 3)
            Else
                AddLine("Error in ResetRegKeyToExpired: " + ex.Message, 3)


            End If
        End Try
    End Sub
    Public Sub GetVersionText()
        Dim moESVersionInput As New PelviVan.ESInfo.VersionInfo()
        Dim moESVersionInfoOutput As New PelviVan.ESInfo.ES_ReturnInfo()
        AddLine("Getting Version Info", 1)
        Try
            Dim oRegKey As RegistryKey
            ' When this machine is not a site server, the product values are read from the HKLM of
            ' gsSiteServerName: the 64-bit view first, then the 32-bit view.
            If mbSiteServer = False Then
                oRegKey = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, gsSiteServerName, RegistryView.Registry64)
                If oRegKey Is Nothing Then
                    oRegKey = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, gsSiteServerName, RegistryView.Registry32)
                End If
                ' The base key is kept so it can be closed once the product subkey is open. The
                ' subkey handle stays usable afterward.
                Dim oBaseKey As RegistryKey = oRegKey
                oRegKey = oRegKey.OpenSubKey("Software\Ralrato\" + msProduct, False)
                oBaseKey.Close()
            Else
                oRegKey = Registry.LocalMachine.OpenSubKey("Software\Ralrato\" + msProduct, False)

            End If
            Dim sValue As String = oRegKey.GetValue("Version")
            AddLine("...Current installed Version: " + sValue, 1)
            moESVersionInput.Version = sValue
            moESVersionInput.Product = msProduct

            ' Version and RingCode together with the product name make up the version request. If
            ' the product key is missing, oRegKey is Nothing and the handler logs the error.
            sValue = oRegKey.GetValue("RingCode")
            AddLine("...Current installed Ring: " + sValue, 1)
            moESVersionInput.RingCode = sValue

            moESVersionInfoOutput = goESInfoService.GetVersionText(moESVersionInput)
            gsText = moESVersionInfoOutput.Text
            gsTitle = moESVersionInfoOutput.Title
            gsURL = moESVersionInfoOutput.URL
            gsDescription = moESVersionInfoOutput.Description

            AddLine("...Version Info: " + gsText, 1)
            AddLine("...Description: " + gsDescription, 1)
            AddLine("...DownloadURL: " + gsURL, 1)

            ' A non-empty result shows the pop-up in info mode, with the download link and the
            ' description button. gbFormShowing stops CheckNow from showing a second message.
            If gsText <> "" Then
                gbFormShowing = True
                gbVersionShown = True
                frmPopUp.btnDescription.Visible = True
                frmPopUp.picInfo.Visible = True
                frmPopUp.picWarning.Visible = False
                frmPopUp.lnklblURL.Visible = True
                frmPopUp.ShowDialog()
            End If
        Catch ex As Exception
            AddLine("Error in GetVersionText: " + ex.Message, 3)
            AddLine("HResult Code: " & ex.HResult.ToString, 3)
            Call ErrorCollections(ex.Message, ex.HResult.ToString)

        End Try

    End Sub
    ''' <summary>
    ''' Gives feedback only when the command line contains "/CheckNow". The message comes from
    ''' ErrorCodeCheck: a fixed line when everything is fine, or the stored problem otherwise.
    ''' </summary>
    Private Sub CheckIfRunByService()
        Dim sMsg As String = ""
        AddLine("CheckingIfRunByService", 1)
        Try
            If msCommandLine.Contains("/CheckNow") Then
                AddLine("Popup was run by the ES SysTray", 1)
                sMsg = ErrorCodeCheck()
                AddLine("sMsg: " & sMsg, 1)

                If sMsg = "All Good" Then

                    MsgBox("You are currently up-to-date", , "Ralrato Service")
                Else


                    MsgBox(sMsg)
                End If

            End If
        Catch ex As Exception
            AddLine("Popup was not run by the service", 1)
        End Try

    End Sub
    ''' <summary>
    ''' Shows the license-key form when none of the listed products has a non-empty LicenseKey.
    ''' </summary>
    Private Sub CheckForLicenseKey()
        If ProductsExistInReg() = False Then
            frmLK.ShowDialog()
        End If
    End Sub
    Private Sub CheckForLicensing()
    End Sub
    Private Function ProductsExistInReg() As Boolean
        ' The array has four slots, but only indexes 0 to 2 are filled and looped over. A key
        ' found under a secondary product is copied into the "Ralrato Service" key, so the last
        ' such product wins. gsLK keeps its previous value when a product's key is missing.
        Dim sProducts(3) As String
        Dim i As Integer
        Dim bEnhanReg As Boolean = False

        sProducts(0) = "Ralrato Service"
        sProducts(1) = "Ralrato Reporting"
        sProducts(2) = "Warranty Information Reporting"
        i = 0
        Do Until i = 3
            Try
                Dim Key As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Ralrato\" + sProducts(i), False)
                gsLK = Key.GetValue("LicenseKey")
                gsCompany = Key.GetValue("CompanyName")
                ' A missing LicenseKey value reads as Nothing, and VB treats Nothing as equal to
                ' "", so it counts as not found. A key from index 0 only sets the flag, while keys
                ' from indexes 1 and 2 are also copied.
                If i > 0 And gsLK <> "" Then
                    WriteLKInfoToReg("Ralrato Service", False)
                    bEnhanReg = True
                ElseIf i = 0 And gsLK <> "" Then
                    bEnhanReg = True
                End If
            Catch
                AddLine("Unable to find: " & sProducts(i) & " in the registry", 1)
            End Try
            i = i + 1
        Loop

        If bEnhanReg Then
            AddLine("Products found in Reg.", 1)
            Return True
        Else
            AddLine("No Ralrato Products found in Reg.", 1)
            Return False
        End If

    End Function
    Private Sub CheckProductsInstalled()

    End Sub

    Public Sub WriteLKInfoToReg(sProduct As String, vbNew As Boolean)
        AddLine("Writing LK to the registry for: " + sProduct, 1)
        Try
            Dim ESKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software", True)
            ESKey.CreateSubKey("Ralrato\" & sProduct)
            ESKey.Close()
            ESKey = Registry.LocalMachine.OpenSubKey("Software\Ralrato\" & sProduct, True)
            ESKey.SetValue("LicenseKey", gsLK)
            ESKey.SetValue("CompanyName", gsCompany)

            If vbNew Then
                ESKey.SetValue("Version", "0.0.0.0")
                ESKey.SetValue("RingCode", "Slow")
            End If
            ESKey.Close()
            ESKey = Nothing

        Catch ex As Exception

            If ex.Message.Contains("Requested registry access is not allowed") Then
                AddLine("The user does not have the required privleges.", 3)
            Else
                AddLine("Error in Write LK to the Registry: " + ex.Message, 3)

            End If
        End Try

    End Sub
    ''' <summary>
    ''' Writes the same LicenseKey and CompanyName values as WriteLKInfoToReg but never seeds
    ''' Version or RingCode, so existing values stay as they are.
    ''' </summary>
    Public Sub UpdateLKInRegistry(sProduct As String)
        AddLine("Updating LK to the registry for: " + sProduct, 1)
        Try

            Dim ESKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software", True)
            ESKey.CreateSubKey("Ralrato\" & sProduct)
            ESKey.Close()
            Dim ESProductKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Ralrato\" & sProduct, True)
            ESProductKey.SetValue("LicenseKey", gsLK)
            ESProductKey.SetValue("CompanyName", gsCompany)

            ESProductKey.Close()


        Catch ex As Exception

            If ex.Message.Contains("Requested registry access is not allowed") Then
                AddLine("The user does not have the required privleges.", 3)
            Else
                AddLine("Error in UpdateLKInRegistry: " + ex.Message, 3)

            End If
        End Try

    End Sub
    Public Function ReadLicenseFile() As Boolean
        Dim sReturnVal As String
        ReadLicenseFile = False
        Try
            ' The path comes from the license form's text box. A missing or unreadable file
            ' throws, and the handler returns False.
            sReturnVal = My.Computer.FileSystem.ReadAllText(frmLK.txtKey.Text)
            Dim i As Integer
            Dim iKeyPos As Integer = sReturnVal.IndexOf("LicenseKey")

            ' The file must contain "LicenseKey" after its first character. Position 0 or no match
            ' returns False without changing gsLK or gsCompany.
            If iKeyPos > 0 Then
                Dim sLK As String
                sLK = sReturnVal.Substring(iKeyPos)
                i = sLK.IndexOf(":")
                ' The key is everything after the first colon that follows "LicenseKey", trimmed.
                ' For "Company: X" then a newline then "LicenseKey: K", this gives "K".
                gsLK = sLK.Substring(i + 1).Trim()
                ' Drops "LicenseKey", everything after it, and the one character just before it.
                ' The company is then the trimmed text after the first colon, "X" in the same
                ' example. With no colon, IndexOf returns -1 and all of the text is kept.
                sReturnVal = sReturnVal.Substring(0, iKeyPos - 1)
                i = sReturnVal.IndexOf(":")
                sReturnVal = sReturnVal.Substring(i + 1)
                gsCompany = sReturnVal.Trim()
                ReadLicenseFile = True
            End If

        Catch ex As Exception
            AddLine("License Key File is incorrect", 3)
            ReadLicenseFile = False
        End Try

    End Function
    ''' <summary>
    ''' Turns msError into the text for the message box. The connection status becomes a fixed
    ''' unavailable message, the expiry statuses pass through unchanged, and anything else,
    ''' including an empty value, gives "All Good".
    ''' </summary>
    Private Function ErrorCodeCheck() As String
        Select Case msError
            Case "RemoteNotResolved"
                Return "The Ralrato webserver (https://licensing.example/Info/ESInfo.svc) is not available at this time. Please try again."
            Case "Renewal Date has passed", "Demo key has expired", "SAAS licensing has expired", "License Key is inactive"

                Return msError
            Case Else
                Return "All Good"
        End Select
    End Function
    Private Sub ErrorCollections(ByVal sError As String, ByVal sErrorCode As String)
        ' The HResult is checked before the message, and a match ends the method. Messages must
        ' match exactly, so a longer message is not matched, and msError keeps its previous value.
        Select Case sErrorCode
            Case "-2146233079"
                msError = "RemoteNotResolved"
                Exit Sub
        End Select
        Select Case sError
            Case "service is unavailable"
                msError = "RemoteNotResolved"
                Exit Sub
            Case "Unable to connect to the remote server"
                msError = "RemoteNotResolved"
                Exit Sub
        End Select
    End Sub
    Public Sub VerifySiteServer()

        Try
            ' The 32-bit view is tried first. If the Setup key is not there, the 64-bit view is
            ' read, and a key missing from both views throws and ends in the handler as not a site
            ' server.
            Dim oReg As RegistryKey = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
            oReg = oReg.OpenSubKey("SOFTWARE\Microsoft\SMS\Setup")
            Dim iSMSType As Integer
            If Not oReg Is Nothing Then
                ' CInt of a missing value gives 0, which falls to Case Else.
                iSMSType = CInt(oReg.GetValue("Type"))

            Else
                oReg = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
                oReg = oReg.OpenSubKey("SOFTWARE\Microsoft\SMS\Setup")
                iSMSType = CInt(oReg.GetValue("Type"))

            End If

            mbSiteServer = False
            ' iSMSType is an Integer, so the string cases "1" and "8" are converted to numbers for
            ' the comparison.
            Select Case iSMSType

                Case "1" ' Primary Site

                    AddLine("This is a SMS Server", 1)
                    mbSiteServer = True

                Case "8" 'CAS

                    AddLine("This is a CAS", 1)
                    mbSiteServer = True
                Case Else
                    ' For a machine that is not a site server, GetDirectoryPath runs with whatever
                    ' msProduct holds at this point.
                    GetDirectoryPath()
                    AddLine("Not a SMS site Server", 3)
                    mbSiteServer = False
            End Select
        Catch ex As Exception
            AddLine("Not a SMS site Server", 1)
            mbSiteServer = False
        End Try
    End Sub
    ''' <summary>
    ''' Writes one string value to the named product key, creating the key first. The log text
    ''' mentions the site server because CheckSiteServer is the caller here.
    ''' </summary>
    Public Sub AddToRegistry(sProduct As String, sTitle As String, sValue As String)
        AddLine("Writing Site Server info to registry", 1)
        Try

            Dim ESKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software", True)
            ESKey.CreateSubKey("Ralrato\" & sProduct)
            ESKey.Close()
            Dim ESProductKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Ralrato\" & sProduct, True)
            ESProductKey.SetValue(sTitle, sValue)


            ESProductKey.Close()


        Catch ex As Exception

            If ex.Message.Contains("Requested registry access is not allowed") Then
                AddLine("The user does not have the required privleges.", 3)
            Else
                AddLine("Error in Write Site Server info to the Registry: " + ex.Message, 3)

            End If
        End Try

    End Sub
    Private Sub CheckNow()
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        AddLine("Check Now", 1)
        ' Runs first so that mbSiteServer and gsSiteServerName are set before any GetVersionText
        ' call.
        CheckSiteServer()

        Try
            ' A missing service key makes GetValue throw. The outer handler then logs a warning
            ' and shows the license-key form instead of checking products.
            Dim ESKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Ralrato\Ralrato Service", False)
            gsLK = ESKey.GetValue("LicenseKey")
            gsCompany = ESKey.GetValue("CompanyName")
            ESKey.Close()

            moESCompanyInfo.CompanyName = gsCompany
            moESCompanyInfo.LK = gsLK
            Dim sNames() As String
            Try
                ' A failed call is logged and leaves the list as it was, so the loops below may
                ' have nothing to process.
                moProductList.AddRange(goESInfoService.GetLicensingInfo(moESCompanyInfo))

                AddLine("...Num items returned: " + moProductList.Count.ToString, 1)
            Catch ex As Exception
                AddLine("Error in Getting Licensing Info: " & ex.Message, 3)
            End Try
            AddLine("Products returned for ES Service LK: ", 1)
            For Each info In moProductList
                AddLine("..." & info.ProductName, 1)
            Next
            For Each info2 In moProductList

                AddLine("Processing: " + info2.ProductName, 1)
                ' Each entry's own key replaces gsLK before processing, so ProcessProduct and
                ' SendInformation send that entry's key.
                gsLK = info2.LK
                Try
                    Select Case info2.ProductName
                        Case "EAM"
                            ' For the first case, FullNames is a comma list that is split without
                            ' trimming. "A,B" gives "A" and "B", while "A, B" gives "A" and " B",
                            ' leading space included, and each part becomes msProduct in turn.
                            sNames = info2.FullNames.Split(CChar(","))

                            For i = 0 To sNames.Count - 1


                                msProduct = sNames(i)
                                gsLK = info2.LK

                                ProcessProduct()
                            Next
                        Case "Renewal Date has passed", "Demo key has expired", "SAAS licensing has expired", "License Key is inactive"


                            AddLine(info2.ProductName & ": " + info2.ExpiryDate, 2)
                            ' An expiry entry is only recorded. If several arrive, the last one
                            ' sets msError.
                            msError = info2.ProductName


                        Case Else
                            gsLK = info2.LK

                            msProduct = info2.FullNames

                            ProcessProduct()


                    End Select
                Catch ex As Exception
                    AddLine("Error in CheckNow: " + ex.Message, 3)
                End Try
            Next

            ' gbRenewal stays True once any product's renewal check sets it, so the version check
            ' for the service product runs once, after the loop.
            If gbRenewal = True Then
                AddLine("Processing: Ralrato Service", 1)
                msProduct = "Ralrato Service"
                GetVersionText()
            End If
            If gbFormShowing = False Then
                CheckIfRunByService()
            End If


            AddLine("Application complete", 1)
        Catch ex As Exception
            AddLine("Unable to find the Ralrato Service LK. Showing the LK form", 2)
            AddLine("Error: " + ex.Message, 2)
            frmLK.ShowDialog()

        End Try

    End Sub
    Private Sub SendInformation()
        Dim moESINput As New PelviVan.ESInfo.ESInput()
        Dim moESOutput As New PelviVan.ESInfo.ESOutput()
        AddLine("Sending Info for: " + msProduct, 1)
        Try
            ' Reads the product's Version and RingCode. The company and key come from gsCompany
            ' and gsLK, which the caller sets.
            Dim registryKey2 As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Ralrato\" + msProduct, False)
            Dim svalue As String = registryKey2.GetValue("Version")
            AddLine("...Current installed Version: " + svalue, 1)
            moESINput.Version = svalue
            moESINput.Product = msProduct
            svalue = registryKey2.GetValue("RingCode")
            AddLine("...Current Ring Code: " + svalue, 1)
            moESINput.RingCode = svalue
            moESINput.CompanyName = gsCompany
            moESINput.LK = gsLK
            ' GetConsoleID returns "0" when no WMI site or SupportID is found.
            moESINput.CMConsoleID = GetConsoleID()
            AddLine("...ConsoleID: " + moESINput.CMConsoleID, 1)


            AddLine("Sending Information", 1)

            moESOutput = goESInfoService.CheckInformation(moESINput)

            AddLine("Infomation returned", 1)
            AddLine("...Popup required= " + moESOutput.PopUpRequired.ToString, 1)
            ' PopUpRequired leads to the renewal check and then the version check for the same
            ' msProduct.
            If moESOutput.PopUpRequired = True Then
                GetTextToBeDisplayed()
            End If
            ' Stores the service's license type and expiry in the product key, where LKExpired
            ' reads them next, and writes back the key that was used.
            Dim ESKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Ralrato\" & msProduct, True)
            ESKey.SetValue("LKType", moESOutput.LKType)
            ESKey.SetValue("LKExpiry", moESOutput.LKExpiry)
            ESKey.SetValue("LicenseKey", gsLK)
        Catch ex As Exception
            AddLine("Error in SendInformation: " + ex.Message, 3)
        End Try
    End Sub
    Private Sub CreateLKFile(ByVal sExpiry As String, sType As String)
        Try
            AddLine("Create Temp file with LK expiry info", 1)
            Dim sChar As String = ""
            Dim myDirpath As String
            Dim lLen, lRemove As Integer
            ' Finds the temp directory with the same backslash walk as FindTempDirectory, but the
            ' empty temp file is left in place.
            Dim sTempPath As String = My.Computer.FileSystem.GetTempFileName

            lLen = sTempPath.Length
            lRemove = 0
            Do Until sChar = "\" Or lLen = 1
                lLen = lLen - 1
                sChar = sTempPath.Substring(lLen, 1)
                lRemove = lRemove + 1
            Loop

            myDirpath = sTempPath.Remove(lLen, lRemove)

            Dim sFileName = myDirpath & "\ESTemp.txt"

            Dim writer As System.IO.StreamWriter
            ' The True argument opens the file for appending, so each call adds another block of
            ' four lines: product, type, expiry, key.
            writer = My.Computer.FileSystem.OpenTextFileWriter(sFileName, True)


            writer.WriteLine(msProduct)
            writer.WriteLine(sType)
            writer.WriteLine(sExpiry)
            writer.WriteLine(gsLK)

            writer.Close()
            AddLine("...Path: " & sFileName, 1)
            AddLine("...Product: " & msProduct, 1)
            AddLine("...Type: " & sType, 1)
            AddLine("...Expiry: " & sExpiry, 1)
            AddLine("...LK: " & If(gsLK = "", "", "*****"), 1)

        Catch ex As Exception
            AddLine("Error in CreateLKFile: " + ex.Message, 3)
        End Try
    End Sub
    Private Function GetConsoleID() As String
        Dim sSupportID As String = ""


        Try
            Dim collItems As Object
            ' An empty server name makes ConnectToWMI connect locally and set msSiteCode before
            ' the query below uses it.
            moWQLConnection = ConnectToWMI("", "", "")

            ' Backslashes and single quotes in the site code are escaped for the WQL string
            ' literal: a code AB'C becomes AB\'C.
            Dim sWQLQuery As Object = "SELECT * FROM SMS_Identification WHERE ThisSiteCode= '" & Replace(Replace(msSiteCode, "\", "\\"), "'", "\'") & "'"

            ' If ConnectToWMI returned an empty string, this late-bound call throws, and the
            ' handler returns "0".
            collItems = moWQLConnection.ExecQuery(sWQLQuery, , 16)

            ' If several rows come back, the last SupportID is kept. An empty result gives "0".
            For Each objItem In collItems
                sSupportID = objItem.SupportID
            Next

            If sSupportID <> "" Then
                Return sSupportID

            End If

            Return "0"
        Catch ex As Exception
            AddLine("Error in GetConsoleID: " & ex.Message, 3)
            Return "0"

        End Try

    End Function
    Public Function ConnectToWMI(server, userName, userPassword)
        ' With On Error Resume Next, failures do not throw. Err.Number is checked after each
        ' ConnectServer call to decide whether to give up and return "".
        On Error Resume Next
        Dim oWbemLocator As Object
        Dim oNTWk As Object
        oWbemLocator = CreateObject("WbemScripting.SWbemLocator")

        oWbemLocator.Security_.AuthenticationLevel = 6
        oNTWk = CreateObject("WScript.NetWork")

        ' The server name is compared with the local computer name without regard to case.
        ' GetConsoleID passes an empty name, which does not match a non-empty computer name, so
        ' this block is skipped for that call.
        If UCase(oNTWk.ComputerName) = UCase(server) Then
            Dim WMINamespaceSecured As Boolean = True
            userName = "smsdomain\administrator"

            userPassword = "password"

            server = "\\smsserver"
        End If

        ' Connects to the root provider namespace first. The provider location found there gives
        ' the machine and site code used for the site namespace.
        Dim WMI As Object = oWbemLocator.ConnectServer(server, "root\sms", userName, userPassword)

        If Err.Number <> 0 Then
            AddLine("Couldn't connect: " & Err.Description, 1)
            Return ""

        End If
        Dim oSMSProviderLoc As Object = WMI.InstancesOf("SMS_ProviderLocation")

        For Each oSMSProvider In oSMSProviderLoc

            ' Only the provider marked for the local site is used. Its site namespace is built as
            ' "root\sms\site_" plus the site code, and the method returns that connection. Without
            ' such a provider, it returns "".
            If oSMSProvider.ProviderForLocalSite = True Then
                WMI = oWbemLocator.ConnectServer(oSMSProvider.Machine, "root\sms\site_" & oSMSProvider.SiteCode, userName, userPassword)
                msSiteCode = oSMSProvider.sitecode
                AddLine("...Site Code: " & msSiteCode, 1)
                If Err.Number <> 0 Then
                    AddLine("Couldn't connect:" & Err.Description, 1)
                    Return ""
                End If
                Return WMI

            End If
        Next
        Return ""

    End Function
    ''' <summary>
    ''' Uses msProduct and gsLK as set by the caller. A missing product key throws on GetValue, and
    ''' the handler creates the key with seed values before the service is asked.
    ''' </summary>
    Private Sub ProcessProduct()
        Dim sValue As String

        Try
            Dim regkey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Ralrato\" + msProduct, False)
            sValue = regkey.GetValue("LicenseKey")
            AddLine("...." & msProduct & " exists in registry", 1)
        Catch
            Call WriteLKInfoToReg(msProduct, True)

        End Try

        SendInformation()
        ' Runs after SendInformation, so it reads the LKType and LKExpiry values just written.
        If LKExpired() Then
            AddLine("...LK Expired", 1)
            RunUninstall()
        Else
            AddLine("...LK has Not expired", 1)

        End If
    End Sub
    Private Function LKExpired() As Boolean
        Dim dLKDate As Date


        Dim sExpiry As String = ""

        Dim sType As String
        AddLine("Checking for LK Expiry", 1)
        Try
            Dim RegKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Ralrato\" + msProduct, False)
            sExpiry = RegKey.GetValue("LKExpiry")
            AddLine("...LK Expiry: " + sExpiry, 1)
            sType = RegKey.GetValue("LKType")
            AddLine("...LK Type: " + CStr(sType), 1)
            ' sType is the string read from the registry. Case "2" compares it as a string, while
            ' Case 3 converts it for a numeric comparison. Any other type, or a missing type, is
            ' never treated as expired.
            Select Case sType
                Case "2"
                    ' An expiry text that cannot be parsed as a date under the current culture
                    ' counts as not expired.
                    If IsDate(sExpiry) = True Then
                        dLKDate = CType(sExpiry, Date)

                        If Now > dLKDate Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If

                Case 3
                    If IsDate(sExpiry) = True Then
                        dLKDate = CType(sExpiry, Date)
                        ' Type 3 allows seven extra days: an expiry date D counts as expired only
                        ' once Now is later than D plus 7 days.
                        dLKDate = dLKDate.AddDays(7)
                        If Now > dLKDate Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If

                Case Else
                    Return False

            End Select
        Catch ex As Exception
            AddLine("Error in LKExpired: " + ex.Message, 3)
            Return False
        End Try

    End Function
    Private Sub RunUninstall()
        Dim myProcess As New Diagnostics.Process
        Dim myProcessStartInfo As New Diagnostics.ProcessStartInfo

        ' Refreshes msDir from the product's Path value, which resets any path appended on an
        ' earlier call.
        Call GetDirectoryPath()
        Try
            If msDir <> "" Then
                AddLine("Running Uninstall", 1)
                ' Product names containing the reporting name use the bin\Setup uninstaller. Every
                ' other product uses the Setup\WIR_Uninstall path.
                If msProduct.Contains("Ralrato Reporting") Then
                    msDir &= "\bin\Setup\Ralrato Reporting Uninstall"
                Else
                    msDir &= "\Setup\WIR_Uninstall"
                End If

                AddLine(msDir, 1)
                myProcessStartInfo.FileName = msDir
                ' The "runas" verb requests elevation, and a verb needs UseShellExecute set to
                ' True. Start is Process.Start, imported at the top, and it returns without
                ' waiting for the uninstaller to exit.
                myProcessStartInfo.UseShellExecute = True
                myProcessStartInfo.Arguments = "/Silent"
                myProcessStartInfo.Verb = "runas"

                Start(myProcessStartInfo)

            End If
            AddLine("...Uninstall completed successfully", 1)
        Catch ex As Exception
            AddLine("...Error in RunUninstall: " + ex.Message, 3)
        End Try
    End Sub
    Private Sub GetDirectoryPath()

        Try
            Dim oReg As RegistryKey
            ' Looks in the 32-bit registry view first, then the 64-bit view. If neither has the
            ' key, oReg is Nothing and the handler logs it, leaving msDir unchanged.
            oReg = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)
            oReg = oReg.OpenSubKey("SOFTWARE\Ralrato\" & msProduct)
            If oReg Is Nothing Then
                oReg = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)
                oReg = oReg.OpenSubKey("SOFTWARE\Ralrato\" & msProduct)
            End If
            msDir = oReg.GetValue("Path")
            AddLine("Directory: " & msDir, 1)
        Catch ex As Exception
            AddLine("Error in GetDirectoryPath: " & ex.Message, 3)

        End Try
    End Sub

    ''' <summary>
    ''' ANSI declaration. The ByVal String parameter is passed as a writable buffer that
    ''' GetCurrentUser pre-sizes, and nSize gives the buffer length.
    ''' </summary>
    Declare Ansi Function GetUserName Lib "advapi32.dll" Alias "GetUserNameA" (ByVal lpBuffer As String, ByRef nSize As Integer) As Integer

    ''' <summary>
    ''' Follows the same path as CheckNow but uses the ESInfo_WIRO client and ProcessProduct2, which
    ''' receives each product name as an argument instead of reading msProduct.
    ''' </summary>
    Private Sub CheckNow2()
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        AddLine("Check Now2", 1)
        CheckSiteServer()

        Try
            Dim ESKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Ralrato\Ralrato Service", False)
            gsLK = ESKey.GetValue("LicenseKey")
            gsCompany = ESKey.GetValue("CompanyName")
            ESKey.Close()

            moESCompanyInfo1.CompanyName = gsCompany
            moESCompanyInfo1.LK = gsLK
            Dim sNames() As String
            Try
                moProductList1.AddRange(moESInfoService.GetLicensingInfo(moESCompanyInfo1))
                AddLine("...Num items returned: " + moProductList1.Count.ToString, 1)

            Catch ex As Exception
                AddLine("Error in Getting Licensing Info: " & ex.Message, 3)
            End Try
            AddLine("Products returned for ES Service LK: ", 1)
            For Each info In moProductList1
                AddLine("..." & info.ProductName, 1)
            Next
            For Each info2 In moProductList1

                AddLine("Processing: " + info2.ProductName, 1)
                gsLK = info2.LK
                Try
                    Select Case info2.ProductName
                        Case "EAM"
                            sNames = info2.FullNames.Split(CChar(","))

                            For i = 0 To sNames.Count - 1
                                ProcessProduct2(sNames(i))

                            Next
                        Case "Renewal Date has passed", "Demo key has expired", "SAAS licensing has expired", "License Key is inactive"


                            AddLine(info2.ProductName & ": " + info2.ExpiryDate, 2)
                            msError = info2.ProductName


                        Case Else

                            ProcessProduct2(info2.FullNames)


                    End Select
                Catch ex As Exception
                    AddLine("Error in CheckNow: " + ex.Message, 3)
                End Try
            Next

            If gbRenewal = True Then
                AddLine("Processing: Ralrato Service", 1)
                msProduct = "Ralrato Service"
                GetVersionText()
            End If
            If gbFormShowing = False Then
                CheckIfRunByService()
            End If


            AddLine("Application complete", 1)
        Catch ex As Exception
            AddLine("Unable to find the Ralrato Service LK. Showing the LK form", 2)
            AddLine("Error: " + ex.Message, 2)
            frmLK.ShowDialog()

        End Try

    End Sub
    ''' <summary>
    ''' Unlike SendInformation, this reads CompanyName and LicenseKey from the product's own
    ''' registry key rather than from gsCompany and gsLK. Afterward it writes back only the license
    ''' type and expiry.
    ''' </summary>
    Private Sub SendInformation2()
        Dim moESINput As New PelviVan.ESInfo_WIRO.ESInput()
        Dim moESOutput As New PelviVan.ESInfo_WIRO.ESOutput()
        AddLine("Sending Info for: " + msProduct, 1)
        Try
            Dim registryKey2 As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Ralrato\" + msProduct, True)
            Dim svalue As String = registryKey2.GetValue("Version")
            AddLine("...Current installed Version: " + svalue, 1)
            moESINput.Version = svalue
            moESINput.Product = msProduct
            svalue = registryKey2.GetValue("RingCode")
            AddLine("...Current Ring Code: " + svalue, 1)
            moESINput.RingCode = svalue
            svalue = registryKey2.GetValue("CompanyName")
            AddLine("...CompanyName: " + svalue, 1)
            moESINput.CompanyName = svalue
            svalue = registryKey2.GetValue("LicenseKey")
            AddLine("...LicenseKey: " & If(svalue = "", "", "*****"), 1)
            moESINput.LK = svalue
            moESINput.CMConsoleID = GetConsoleID()
            AddLine("...ConsoleID: " + moESINput.CMConsoleID, 1)

            AddLine("Sending Information", 1)

            moESOutput = moESInfoService.CheckInformation(moESINput)

            AddLine("Infomation returned", 1)
            AddLine("...Popup required= " + moESOutput.PopUpRequired.ToString, 1)
            If moESOutput.PopUpRequired = True Then
                GetTextToBeDisplayed()
            End If
            Dim ESKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Ralrato\" & msProduct, True)
            ESKey.SetValue("LKType", moESOutput.LKType)
            ESKey.SetValue("LKExpiry", moESOutput.LKExpiry)
        Catch ex As Exception
            AddLine("Error in SendInformation: " + ex.Message, 3)
        End Try
    End Sub
    ''' <summary>
    ''' Checks the product key, and WriteLKInfoToReg creates it if it is missing. Only then does
    ''' msProduct take the name, because SendInformation2, LKExpired2 and RunUninstall2 read the
    ''' product from msProduct.
    ''' </summary>
    Private Sub ProcessProduct2(sProduct As String)
        Dim sValue As String

        Try
            Dim regkey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Ralrato\" + sProduct, False)
            sValue = regkey.GetValue("LicenseKey")
            AddLine("...." & sProduct & " exists in registry", 1)
        Catch
            Call WriteLKInfoToReg(sProduct, True)

        End Try
        msProduct = sProduct

        SendInformation2()
        If LKExpired2() Then
            AddLine("...LK Expired", 1)
            RunUninstall2()
        Else
            AddLine("...LK has Not expired", 1)

        End If
    End Sub
    ''' <summary>
    ''' Uses the same expiry rules as LKExpired: type "2" expires at the stored date, type 3 seven
    ''' days after it, and other types, unparsable dates and errors return False.
    ''' </summary>
    Private Function LKExpired2() As Boolean
        Dim dLKDate As Date


        Dim sExpiry As String = ""

        Dim sType As String
        AddLine("Checking for LK Expiry", 1)
        Try
            Dim RegKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Ralrato\" + msProduct, True)
            sExpiry = RegKey.GetValue("LKExpiry")
            AddLine("...LK Expiry: " + sExpiry, 1)
            sType = RegKey.GetValue("LKType")
            AddLine("...LK Type: " + CStr(sType), 1)
            Select Case sType
                Case "2"
                    If IsDate(sExpiry) = True Then
                        dLKDate = CType(sExpiry, Date)

                        If Now > dLKDate Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If

                Case 3
                    If IsDate(sExpiry) = True Then
                        dLKDate = CType(sExpiry, Date)
                        dLKDate = dLKDate.AddDays(7)
                        If Now > dLKDate Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If

                Case Else
                    Return False

            End Select
        Catch ex As Exception
            AddLine("Error in LKExpired: " + ex.Message, 3)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Launches the same uninstaller as RunUninstall, with the path from GetDirectoryPath and the
    ''' elevated silent start.
    ''' </summary>
    Private Sub RunUninstall2()
        Dim myProcess As New Diagnostics.Process
        Dim myProcessStartInfo As New Diagnostics.ProcessStartInfo

        Call GetDirectoryPath()
        Try
            If msDir <> "" Then
                AddLine("Running Uninstall", 1)
                If msProduct.Contains("Ralrato Reporting") Then
                    msDir &= "\bin\Setup\Ralrato Reporting Uninstall"
                Else
                    msDir &= "\Setup\WIR_Uninstall"
                End If

                AddLine(msDir, 1)
                myProcessStartInfo.FileName = msDir
                myProcessStartInfo.UseShellExecute = True
                myProcessStartInfo.Arguments = "/Silent"
                myProcessStartInfo.Verb = "runas"

                Start(myProcessStartInfo)

            End If
            AddLine("...Uninstall completed successfully", 1)
        Catch ex As Exception
            AddLine("...Error in RunUninstall: " + ex.Message, 3)
        End Try
    End Sub
    ''' <summary>
    ''' Reads a fixed product key, checking the 32-bit view first and then the 64-bit view, and
    ''' stores its "Reports" value rather than "Path" in msDir.
    ''' </summary>
    Private Sub GetDirectoryPath2()

        Try
            Dim oReg As RegistryKey
            oReg = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32)


            oReg = oReg.OpenSubKey("SOFTWARE\Ralrato\Ralrato Reporting")
            If oReg Is Nothing Then
                oReg = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64)

                oReg = oReg.OpenSubKey("SOFTWARE\Ralrato\Ralrato Reporting")
            End If
            msDir = oReg.GetValue("Reports")
            AddLine("Directory: " & msDir, 1)
        Catch ex As Exception
            AddLine("Error in GetDirectoryPath: " & ex.Message, 3)

        End Try
    End Sub
End Module
