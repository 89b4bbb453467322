' Stand-in for the update and licence web service that the Updater and the paint program call
' through UPD.kaneupd. It serves the files under <folder>/updates/ and answers the SOAP 1.1 calls
' from them; registration is always refused.
' Usage: mono UpdateService.exe <folder> <port>   (listens on 127.0.0.1 only)
Imports System.Security.Cryptography
Imports Updater.UPD

Public Module Service
    Private Const NS As String = "http://updates.example/"
    Private Const SoapNS As String = "http://schemas.xmlsoap.org/soap/envelope/"

    Public Sub Main(ByVal Args As String())
        Start(Args(0), CInt(Args(1)))
        Console.WriteLine("Serving " & Path.GetFullPath(Args(0)) & " at http://127.0.0.1:" & Args(1) & "/service.asmx")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' Starts answering requests on a background thread and returns the listener.
    ''' </summary>
    Public Function Start(ByVal Folder As String, ByVal Port As Integer) As HttpListener
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & Port & "/")
        listener.Start()
        Dim root As String = Path.Combine(Path.GetFullPath(Folder), "updates")
        Dim t As New Threading.Thread(Sub()
                                          While listener.IsListening
                                              Dim ctx As HttpListenerContext
                                              Try
                                                  ctx = listener.GetContext()
                                              Catch
                                                  Exit While
                                              End Try
                                              Answer(ctx, root)
                                          End While
                                      End Sub)
        t.IsBackground = True
        t.Start()
        Return listener
    End Function

    Private Sub Answer(ByVal ctx As HttpListenerContext, ByVal root As String)
        Dim res As HttpListenerResponse = ctx.Response
        Try
            If ctx.Request.HttpMethod = "GET" AndAlso ctx.Request.Url.AbsolutePath.StartsWith("/updates/") Then
                Dim file As String = Path.Combine(root, Uri.UnescapeDataString(ctx.Request.Url.AbsolutePath.Substring(9)))
                If IO.File.Exists(file) Then
                    Dim data() As Byte = IO.File.ReadAllBytes(file)
                    res.ContentLength64 = data.Length
                    res.OutputStream.Write(data, 0, data.Length)
                Else
                    res.StatusCode = 404
                End If
            ElseIf ctx.Request.HttpMethod = "POST" AndAlso ctx.Request.Url.AbsolutePath = "/service.asmx" Then
                Dim req As New XmlDocument
                req.Load(ctx.Request.InputStream)
                Dim call1 As XmlElement = req.GetElementsByTagName("Body", SoapNS)(0).FirstChild
                Dim reply As Object
                Try
                    reply = Compute(call1, root)
                Catch ex As Exception
                    res.StatusCode = 500
                    reply = ex
                End Try
                res.ContentType = "text/xml; charset=utf-8"
                Dim ms As New MemoryStream
                Using w As XmlWriter = XmlWriter.Create(ms, New XmlWriterSettings With {.Encoding = New Text.UTF8Encoding(False)})
                    w.WriteStartElement("soap", "Envelope", SoapNS)
                    w.WriteStartElement("Body", SoapNS)
                    If TypeOf reply Is Exception Then
                        w.WriteStartElement("Fault", SoapNS)
                        w.WriteElementString("faultcode", "soap:Server")
                        w.WriteElementString("faultstring", DirectCast(reply, Exception).Message)
                    Else
                        w.WriteStartElement(call1.LocalName & "Response", NS)
                        w.WriteStartElement(call1.LocalName & "Result", NS)
                        If TypeOf reply Is Data.DataSet Then
                            ' The same schema and diffgram that XmlSerializer writes for a DataSet.
                            DirectCast(reply, Xml.Serialization.IXmlSerializable).WriteXml(w)
                        Else
                            w.WriteString(If(TypeOf reply Is Boolean, XmlConvert.ToString(CBool(reply)), CStr(reply)))
                        End If
                        w.WriteEndElement()
                    End If
                End Using
                res.ContentLength64 = ms.Length
                ms.WriteTo(res.OutputStream)
            Else
                res.StatusCode = 404
            End If
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
        End Try
        res.Close()
    End Sub

    ''' <summary>
    ''' Works out the answer to one SOAP call from its arguments and the files under root.
    ''' </summary>
    Private Function Compute(ByVal call1 As XmlElement, ByVal root As String) As Object
        Dim arg = Function(name As String) As String
                      Dim el As XmlNode = call1.Item(name, NS)
                      Return If(el Is Nothing, "", el.InnerText)
                  End Function
        Select Case call1.LocalName
            Case "IsServiceReady"
                Return True
            Case "GetFileHash"
                Dim file As String = root
                If arg("AppName") <> "" Then file = Path.Combine(file, arg("AppName"))
                If Not XmlConvert.ToBoolean(arg("IsApp")) Then file = Path.Combine(file, arg("Version"))
                Using sha As New SHA256Managed, s As FileStream = IO.File.OpenRead(Path.Combine(file, arg("FileName")))
                    Return BitConverter.ToString(sha.ComputeHash(s)).Replace("-", "")
                End Using
            Case "GetFileVersion"
                Return FileVersion(Path.Combine(root, arg("FileName")))
            Case "CheckForUpdates"
                Dim folder As String = Path.Combine(root, arg("AppName"), arg("AppType"))
                Dim exe As New FileInfo(Path.Combine(folder, arg("AppName") & ".exe"))
                Dim ds As New Updates
                ds.Tables("tblApp").Rows.Add(FileVersion(exe.FullName), exe.Name, FileVersionInfo.GetVersionInfo(exe.FullName).FileDescription, exe.Length)
                If XmlConvert.ToBoolean(arg("DownloadResources")) Then
                    For Each fi As FileInfo In New DirectoryInfo(folder).GetFiles().OrderBy(Function(f) f.Name)
                        If fi.Name <> exe.Name Then ds.Tables("tblRes").Rows.Add(fi.Name, fi.Name, "", fi.Length, fi.LastWriteTime.ToFileTime)
                    Next
                End If
                ds.AcceptChanges()
                Return ds
            Case "RegisterApp"
                Dim ds As New Registration
                ds.Tables("tblReg").Rows.Add(False, "The registration number " & arg("RegNum") & " was not accepted.")
                ds.AcceptChanges()
                Return ds
            Case "RemainingInstallations"
                Return 0
        End Select
        Throw New NotSupportedException("Unknown method " & call1.LocalName)
    End Function

    Private Function FileVersion(ByVal file As String) As String
        Dim v As FileVersionInfo = FileVersionInfo.GetVersionInfo(file)
        Return String.Join(".", v.FileMajorPart, v.FileMinorPart, v.FileBuildPart, v.FilePrivatePart)
    End Function
End Module
