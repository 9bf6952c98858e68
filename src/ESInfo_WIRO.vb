Namespace ESInfo_WIRO
    ''' <summary>
    ''' Second client of the licensing web service: SOAP 1.1 calls to the address in the
    ''' PelviVan_ESInfo_PELVITIA_ESInfo setting.
    ''' </summary>
    <System.Web.Services.WebServiceBinding(Name:="BasicHttpBinding_IESInfo")>
    Public Class BasicHttpBinding_IESInfo
        Inherits SoapHttpClientProtocol

        ''' <summary>
        ''' This client has the same shape as the ESInfo one, but its address comes from a separate
        ''' setting, so the two can point at different servers. The test host's regex replaces every
        ''' matching local .svc address in the config, so both settings get rewritten.
        ''' </summary>
        Public Sub New()
            Url = My.Settings.PelviVan_ESInfo_PELVITIA_ESInfo
        End Sub

        ''' <summary>
        ''' The SoapAction is the same as in the ESInfo client, so one service answers both. Only
        ''' GetLicensingInfo and CheckInformation exist on this client.
        ''' </summary>
        <SoapDocumentMethod("http://tempuri.org/IESInfo/GetLicensingInfo")>
        Public Function GetLicensingInfo(ci As CompanyInput) As LicensingInfo()
            Return Invoke("GetLicensingInfo", New Object() {ci})(0)
        End Function

        <SoapDocumentMethod("http://tempuri.org/IESInfo/CheckInformation")>
        Public Function CheckInformation(esi As ESInput) As ESOutput
            Return Invoke("CheckInformation", New Object() {esi})(0)
        End Function
    End Class

    ''' <summary>
    ''' Unlike ESInfo.CompanyInput, this class has no Product, so requests from this client carry
    ''' only CompanyName and LK.
    ''' </summary>
    Public Class CompanyInput
        Public Property CompanyName As String
        Public Property LK As String
    End Class

    Public Class LicensingInfo
        Public Property ProductName As String
        Public Property LK As String
        Public Property FullNames As String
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
        Public Property PopUpRequired As Boolean
        Public Property LKType As String
        ''' <summary>
        ''' This matches ESInfo.ESOutput field for field, but the two are distinct types. Results
        ''' from one client cannot be passed where the other's type is expected without copying
        ''' fields.
        ''' </summary>
        Public Property LKExpiry As String
    End Class
End Namespace
