' Sends an update-check request to the service URL held in application settings and shows the
' outcome in an Updater form. It builds a SOAP 1.2 message by string concatenation: first an inner
' field block, then the envelope that wraps it. It posts the message synchronously with MSXML2 and
' reads the LicenseUpdateCheck elements from the reply. The form then reports either a newer
' version with its link or that the software is current. Two public module fields keep the info
' and file-server URLs from the last successful reply.
Imports System.Windows.Forms

Module Webservice

    ''' <summary>
    ''' Set only from the reply's URLFileServerName element, so it stays empty until a check
    ''' succeeds, and a failed check keeps the previous value.
    ''' </summary>
    Public URLFile As String = ""
    ''' <summary>
    ''' Set from the reply's URLInfo element and also shown as the link text when an update is
    ''' offered; a failed check leaves it unchanged.
    ''' </summary>
    Public URLInfo As String = ""

    Public Sub callupdatecheck()

        'call update check
        Dim pObjXMLDoc60 As New MSXML2.DOMDocument60
        Dim strLicenseID As String = ""
        Dim strPassword As String = ""
        Dim strProductID As String = "PRODUCT_ID"
        Dim strProductName As String = ""
        Dim strLanguage As String = ""
        Dim strVerifyDaysToDL As String = ""
        ' Sent as the Version field so the service can compare it against its releases;
        ' Version.ToString gives all four parts, for example 1.2.0.0.
        Dim strVersion As String = My.Application.Info.Version.ToString
        Dim strStatus As String = ""
        Dim strResultCode As String = ""
        Dim strVersionString As String = ""
        Dim strLatestFreeVersion As String = ""
        Dim strShortMessage As String = ""
        Dim strActionToTake As String = ""
        ' Created before the request, but displayed only once a readable reply arrives; on failure
        ' it is never shown.
        Dim AddForm As New Updater

        'do the update check and show the update button if an update is available

        Dim xmlhttp60 As New MSXML2.XMLHTTP60
        Dim url As String = My.Settings.service_URL
        ' Values are joined in as raw text, so each must already be valid XML element content; an
        ' empty string yields an empty element.
        Dim strFields As String = "<LicenseUpdateCheck xmlns="""">"
        strFields = strFields & "<LicenseID>" & strLicenseID & "</LicenseID>"
        strFields = strFields & "<Password>" & strPassword & "</Password>"
        strFields = strFields & "<ProductID>" & strProductID & "</ProductID>"
        strFields = strFields & "<ProductName>" & strProductName & "</ProductName>"
        strFields = strFields & "<LanguageCode>" & strLanguage & "</LanguageCode>"
        strFields = strFields & "<VerifyDaysToDL>" & strVerifyDaysToDL.ToString & "</VerifyDaysToDL>"
        strFields = strFields & "<Version>" & strVersion & "</Version>"
        strFields = strFields & "</LicenseUpdateCheck>"


        Dim strSoapXML As String

        strSoapXML = "<?xml version=""1.0"" encoding=""utf-8""?>"
        strSoapXML = strSoapXML & ("<soap12:Envelope xmlns:xsi = ""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd = ""http://www.w3.org/2001/XMLSchema"" xmlns:soap12 = ""http://www.w3.org/2003/05/soap-envelope"" >")
        strSoapXML = strSoapXML & ("<soap12:Body>")
        ' The field block travels inside the operation's xml element, and its empty xmlns keeps
        ' LicenseUpdateCheck out of the operation's namespace.
        strSoapXML = strSoapXML & ("<UpdateCheck xmlns=""http://secure.softwarekey.com/solo/webservices/"">")
        strSoapXML = strSoapXML & ("<xml>")
        strSoapXML = strSoapXML & (strFields)
        strSoapXML = strSoapXML & ("</xml>")
        strSoapXML = strSoapXML & ("</UpdateCheck>")
        strSoapXML = strSoapXML & ("</soap12:Body>")
        strSoapXML = strSoapXML & ("</soap12:Envelope>")
        ' The False argument makes the call synchronous, so send blocks until the reply arrives
        ' and responseText is complete when read.
        xmlhttp60.open("Post", url, False)

        xmlhttp60.setRequestHeader("Content-Type", "text/xml; charset=utf-8")
        xmlhttp60.send(strSoapXML)
        ' An error status, a fault or a body that is not XML holds no LicenseUpdateCheck to read.
        If Not pObjXMLDoc60.loadXML(xmlhttp60.responseText) OrElse pObjXMLDoc60.selectSingleNode("//LicenseUpdateCheck") Is Nothing Then
            MsgBox("The update check failed: the licence service gave no answer", MsgBoxStyle.Critical)
            Exit Sub
        End If

        'response
        strStatus = pObjXMLDoc60.selectSingleNode("//LicenseUpdateCheck/Status").text
        strResultCode = pObjXMLDoc60.selectSingleNode("//LicenseUpdateCheck/ResultCode").text
        strVersionString = pObjXMLDoc60.selectSingleNode("//LicenseUpdateCheck/VersionString").text
        strLatestFreeVersion = pObjXMLDoc60.selectSingleNode("//LicenseUpdateCheck/LatestFreeVersion").text
        strShortMessage = pObjXMLDoc60.selectSingleNode("//LicenseUpdateCheck/ShortMessage").text
        URLInfo = pObjXMLDoc60.selectSingleNode("//LicenseUpdateCheck/URLInfo").text
        URLFile = pObjXMLDoc60.selectSingleNode("//LicenseUpdateCheck/URLFileServerName").text
        strActionToTake = pObjXMLDoc60.selectSingleNode("//LicenseUpdateCheck/ActionToTake").text

        AddForm.Label2.Text = "Installed " & String.Format("Version: {0}", My.Application.Info.Version.ToString)
        AddForm.Label5.Text = strResultCode

            ' Only the value GOURL counts as an available update; any other action, including an
            ' empty one, falls to the up-to-date branch.
            If strActionToTake = "GOURL" Then
                AddForm.Label3.Text = strResultCode
                AddForm.Label3.Text = "Latest version: " & strLatestFreeVersion
                AddForm.LinkLabel1.Text = URLInfo
                AddForm.StartPosition = FormStartPosition.WindowsDefaultLocation
                AddForm.Show()

            Else
                ' Hides the version label, the fourth label, the button and the link so only the
                ' up-to-date message and installed version remain.
                AddForm.Label1.Text = "Your software is up to date."
                AddForm.Label3.Visible = False
                AddForm.Label4.Visible = False
                AddForm.Button1.Visible = False
                AddForm.LinkLabel1.Visible = False
                AddForm.StartPosition = FormStartPosition.WindowsDefaultLocation
                AddForm.Show()

            End If


        ' Drops the request object's reference; the form was shown non-modally, so it stays open
        ' after the method returns.
        xmlhttp60 = Nothing

    End Sub

End Module
