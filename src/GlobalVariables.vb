''' <summary>
''' Shared process-wide state: one ESInfo service client, plus strings and flags that forms read or
''' set, such as the pop-up's title, text and URL.
''' </summary>
Module GlobalVariables
    Public goESInfoService As New ESInfo.BasicHttpsBinding_IESInfo

    Public gsLK As String
    Public gsCompany As String
    Public gbRenewal As Boolean

    Public gbFormShowing As Boolean

    Public gsTitle, gsText As String
    Public gbVersionShown As Boolean
    Public gsURL, gsDescription As String
    Public gsSiteServerName As String
End Module
