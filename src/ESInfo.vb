Namespace ESInfo
    ''' <summary>
    ''' Client of the licensing web service: SOAP 1.1 calls to the address in the
    ''' PelviVan_ESInfo_ESInfo setting.
    ''' </summary>
    <System.Web.Services.WebServiceBinding(Name:="BasicHttpsBinding_IESInfo")>
    Public Class BasicHttpsBinding_IESInfo
        Inherits SoapHttpClientProtocol

        ''' <summary>
        ''' The constructor reads the endpoint from application settings, so each new client uses
        ''' whatever address the config file holds when it is created. The test host rewrites that
        ''' config before starting its child, so these calls reach a local port.
        ''' </summary>
        Public Sub New()
            Url = My.Settings.PelviVan_ESInfo_ESInfo
        End Sub

        ''' <summary>
        ''' This attribute sets the SoapAction header. Invoke names the request and response
        ''' elements after its first argument, so that argument must match the service's operation
        ''' name.
        ''' </summary>
        <SoapDocumentMethod("http://tempuri.org/IESInfo/GetLicensingInfo")>
        Public Function GetLicensingInfo(ci As CompanyInput) As LicensingInfo()
            ' Invoke serializes ci as the only body part and returns an Object array of response
            ' parts. Element 0 is the operation's result, converted implicitly to the declared
            ' return type. A connection failure or a SOAP fault comes back as an exception from
            ' Invoke, not as Nothing.
            Return Invoke("GetLicensingInfo", New Object() {ci})(0)
        End Function

        <SoapDocumentMethod("http://tempuri.org/IESInfo/CheckInformation")>
        Public Function CheckInformation(esi As ESInput) As ESOutput
            ' This follows the same pattern: one argument goes out and the first result part comes
            ' back.
            Return Invoke("CheckInformation", New Object() {esi})(0)
        End Function

        <SoapDocumentMethod("http://tempuri.org/IESInfo/GetRenewalText")>
        Public Function GetRenewalText(ci As CompanyInput) As ES_ReturnInfo
            Return Invoke("GetRenewalText", New Object() {ci})(0)
        End Function

        <SoapDocumentMethod("http://tempuri.org/IESInfo/GetVersionText")>
        Public Function GetVersionText(vi As VersionInfo) As ES_ReturnInfo
            ' The service under stubs answers with empty fields when the Version sent is at or
            ' above its newest version. Otherwise it fills Text, Title, Description and a download
            ' URL.
            Return Invoke("GetVersionText", New Object() {vi})(0)
        End Function
    End Class

    ''' <summary>
    ''' Property names become element names in the request, and the service finds its values by
    ''' those local names. Renaming a property therefore changes what the service receives.
    ''' </summary>
    Public Class CompanyInput
        Public Property CompanyName As String
        Public Property LK As String
        Public Property Product As String
    End Class

    Public Class LicensingInfo
        Public Property ProductName As String
        Public Property LK As String
        Public Property FullNames As String
        ''' <summary>
        ''' ExpiryDate stays a string, so parsing is left to the caller. The service under stubs
        ''' writes it as yyyy-MM-dd HH:mm:ss, one day before the request.
        ''' </summary>
        Public Property ExpiryDate As String
    End Class

    Public Class ESInput
        Public Property Version As String
        Public Property Product As String
        Public Property RingCode As String
        Public Property CompanyName As String
        Public Property LK As String
        Public Property CMConsoleID As String
    End Class

    Public Class ESOutput
        ''' <summary>
        ''' This arrives as the text "true" and is deserialized into a Boolean.
        ''' </summary>
        Public Property PopUpRequired As Boolean
        Public Property LKType As String
        ''' <summary>
        ''' LKType and LKExpiry are plain strings. The service under stubs sends type 2 with an
        ''' expiry that has already passed.
        ''' </summary>
        Public Property LKExpiry As String
    End Class

    Public Class VersionInfo
        Public Property Version As String
        Public Property Product As String
        Public Property RingCode As String
    End Class

    Public Class ES_ReturnInfo
        Public Property Text As String
        Public Property Title As String
        ''' <summary>
        ''' The service builds URL from the request's own host and port plus the installer's file
        ''' name, so the link follows whichever port the client called.
        ''' </summary>
        Public Property URL As String
        Public Property Description As String
    End Class
End Namespace
