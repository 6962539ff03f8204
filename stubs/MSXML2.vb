' Stand-in for the MSXML2 COM library: DOMDocument60 and XMLHTTP60 with the members the add-in
' calls, handing the work to System.Xml and System.Net.
Namespace MSXML2

    Public Class DOMDocument60
        Private ReadOnly document As New Xml.XmlDocument

        ''' <summary>False, as MSXML, when the text is not well-formed XML.</summary>
        Public Function loadXML(bstrXML As String) As Boolean
            Try
                document.LoadXml(bstrXML)
            Catch ex As Xml.XmlException
                Return False
            End Try
            Return True
        End Function

        ''' <summary>Nothing when no node fits the XPath.</summary>
        Public Function selectSingleNode(queryString As String) As IXMLDOMNode
            Dim node = document.SelectSingleNode(queryString)
            Return If(node Is Nothing, Nothing, New IXMLDOMNode With {.text = node.InnerText})
        End Function
    End Class

    Public Class IXMLDOMNode
        Public text As String
    End Class

    Public Class XMLHTTP60
        Private ReadOnly client As New Net.WebClient
        Private method, url As String
        Public responseText As String

        Public Sub open(bstrMethod As String, bstrUrl As String, varAsync As Boolean)
            method = bstrMethod
            url = bstrUrl
        End Sub

        Public Sub setRequestHeader(bstrHeader As String, bstrValue As String)
            client.Headers(bstrHeader) = bstrValue
        End Sub

        ''' <summary>Always synchronous: returns once the whole answer is in responseText, an error status's too, as MSXML.</summary>
        Public Sub send(varBody As String)
            client.Encoding = Text.Encoding.UTF8
            Try
                responseText = client.UploadString(url, method.ToUpperInvariant(), varBody)
            Catch ex As Net.WebException When ex.Response IsNot Nothing
                Using response = ex.Response, reader As New IO.StreamReader(response.GetResponseStream())
                    responseText = reader.ReadToEnd()
                End Using
            End Try
        End Sub
    End Class

End Namespace
