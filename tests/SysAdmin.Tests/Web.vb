Imports System.IO
Imports System.Net
Imports System.Text

''' <summary>
''' Calls the running web services (stubs/web/start) as a signed-in user, over HTTP POST or SOAP.
''' The site's address is the setting SYSADMIN_SITE, by default this machine's web host.
''' </summary>
Friend Module Web

    Friend Const Admin As String = "EXAMPLE\admin:admin-Passw0rd"
    Friend Const NonAdmin As String = "EXAMPLE\jdoe:jdoe-Passw0rd"
    Friend ReadOnly Tempuri As XNamespace = "http://tempuri.org/"

    Private Function Site() As String
        Dim value As String = Environment.GetEnvironmentVariable("SYSADMIN_SITE")
        Return If(String.IsNullOrEmpty(value), "http://127.0.0.1:8480/", value)
    End Function

    ''' <summary>
    ''' Sends the request and returns the status code and the body.
    ''' </summary>
    Friend Function Send(Account As String, Url As String, ContentType As String, Body As String, Optional SoapAction As String = Nothing) As Tuple(Of Integer, String)
        Dim request = CType(WebRequest.Create(Site() & Url), HttpWebRequest)
        request.Method = "POST"
        request.ContentType = ContentType
        If Account IsNot Nothing Then
            request.Headers("Authorization") = "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(Account))
        End If
        If SoapAction IsNot Nothing Then request.Headers("SOAPAction") = """http://tempuri.org/" & SoapAction & """"
        Dim bytes = Encoding.UTF8.GetBytes(Body)
        Using stream = request.GetRequestStream()
            stream.Write(bytes, 0, bytes.Length)
        End Using
        Dim response As HttpWebResponse
        Try
            response = CType(request.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            response = CType(ex.Response, HttpWebResponse)
        End Try
        Using reader As New StreamReader(response.GetResponseStream())
            Return Tuple.Create(CInt(response.StatusCode), reader.ReadToEnd())
        End Using
    End Function

    ''' <summary>
    ''' Calls Method over HTTP POST with the fields given as name, value, name, value...; returns
    ''' the result element, or Nothing for a Sub.
    ''' </summary>
    Friend Function Post(Account As String, Service As String, Method As String, ParamArray Fields() As String) As XElement
        Dim form As New List(Of String)
        For i As Integer = 0 To Fields.Length - 1 Step 2
            form.Add(Fields(i) & "=" & Uri.EscapeDataString(Fields(i + 1)))
        Next
        Dim answer = Send(Account, Service & ".asmx/" & Method, "application/x-www-form-urlencoded", String.Join("&", form))
        Assert.True(answer.Item1 = 200, answer.Item2)
        If answer.Item2.Trim = "" Then Return Nothing
        Return XElement.Parse(answer.Item2)
    End Function

    ''' <summary>
    ''' Calls Method over SOAP with the parameters' XML; returns the response element.
    ''' </summary>
    Friend Function Soap(Account As String, Service As String, Method As String, Parameters As String) As XElement
        Dim envelope As String = "<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/"" " &
            "xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"">" &
            "<soap:Body><" & Method & " xmlns=""http://tempuri.org/"">" & Parameters & "</" & Method & "></soap:Body></soap:Envelope>"
        Dim answer = Send(Account, Service & ".asmx", "text/xml; charset=utf-8", envelope, Method)
        Assert.True(answer.Item1 = 200, answer.Item2)
        Return XElement.Parse(answer.Item2).Descendants(Tempuri + (Method & "Response")).Single
    End Function

    ''' <summary>
    ''' The text of the child element Name of a result.
    ''' </summary>
    Friend Function Value(Result As XElement, Name As String) As String
        Return CStr(Result.Element(Tempuri + Name))
    End Function

End Module
