' A stand-in for UPS's Track service (not UPS's code): answers the Track exchange described in
' shared/ups-track-xml.md on 127.0.0.1, from the account and shipments of one XML data file.
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Threading.Tasks

Public Class TrackServer
    Private ReadOnly _listener As New HttpListener
    Private ReadOnly _data As XElement

    ''' <summary>
    ''' Port 0 takes a free one, which Port then gives.
    ''' </summary>
    Public Sub New(ByVal port As Integer, ByVal dataPath As String)
        If port = 0 Then
            Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            port = CType(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
        End If
        Me.Port = port
        _data = XElement.Load(dataPath)
        _listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
    End Sub

    Public ReadOnly Property Port As Integer

    Public Sub Start()
        _listener.Start()
        Task.Run(AddressOf Serve)
    End Sub

    Public Sub [Stop]()
        _listener.Close()
    End Sub

    Private Sub Serve()
        Do
            Dim context As HttpListenerContext
            Try
                context = _listener.GetContext()
            Catch
                Exit Do
            End Try
            ' A request sent through a proxy names the whole URL; its path is still all that counts.
            If context.Request.Url.AbsolutePath <> "/ups.app/xml/Track" Then
                context.Response.StatusCode = 404
            Else
                Dim body As String
                Using reader As New IO.StreamReader(context.Request.InputStream)
                    body = reader.ReadToEnd()
                End Using
                Dim bytes() As Byte = Text.Encoding.UTF8.GetBytes(Reply(body).ToString())
                context.Response.ContentType = "text/xml"
                context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            End If
            context.Response.Close()
        Loop
    End Sub

    ''' <summary>
    ''' The body is two XML documents, an AccessRequest and a TrackRequest, one after the other.
    ''' </summary>
    Private Function Reply(ByVal body As String) As XElement
        Dim documents As XElement = Nothing
        Try
            documents = XElement.Parse("<Documents>" & Regex.Replace(body, "<\?xml[^>]*\?>", "") & "</Documents>")
        Catch ex As Xml.XmlException
        End Try
        If documents Is Nothing OrElse documents.Nodes.Count <> 2 OrElse documents.Elements.Count <> 2 Then Return Failure("10001", "The XML document is not well formed")

        For Each value As XElement In _data.<AccessRequest>.Elements
            If documents.<AccessRequest>.Elements(value.Name).Value <> value.Value Then Return Failure("250002", "Invalid Authentication Information")
        Next

        Dim number As String = documents.<TrackRequest>.<TrackingNumber>.Value
        Dim found As XElement = _data.<Shipment>.FirstOrDefault(
            Function(s) number <> "" AndAlso (s.<ShipmentIdentificationNumber>.Value = number OrElse s.<Package>.<TrackingNumber>.Any(Function(t) t.Value = number)))
        If found Is Nothing Then Return Failure("151018", "Invalid tracking number")

        ' A stored warning travels in the Response, beside the success, not in the Shipment.
        Dim shipment As New XElement(found)
        shipment.<Error>.Remove()
        Return <TrackResponse>
                   <Response>
                       <ResponseStatusCode>1</ResponseStatusCode>
                       <ResponseStatusDescription>Success</ResponseStatusDescription>
                       <%= found.<Error> %>
                   </Response>
                   <%= shipment %>
               </TrackResponse>
    End Function

    Private Function Failure(ByVal code As String, ByVal description As String) As XElement
        Return <TrackResponse>
                   <Response>
                       <ResponseStatusCode>0</ResponseStatusCode>
                       <ResponseStatusDescription>Failure</ResponseStatusDescription>
                       <Error>
                           <ErrorSeverity>Hard</ErrorSeverity>
                           <ErrorCode><%= code %></ErrorCode>
                           <ErrorDescription><%= description %></ErrorDescription>
                       </Error>
                   </Response>
               </TrackResponse>
    End Function
End Class
