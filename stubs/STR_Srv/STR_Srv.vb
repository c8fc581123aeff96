' Stand-in for the STR web servers (the config server and the STR server), for runs and tests on
' this machine. It answers on port 8085 for any host name, so the programs reach it through
' http_proxy=http://127.0.0.1:8085 with their fixed URLs:
'   GET  /RICCFG/cfg.xml  the sources' configurations, from cfg.xml kept in stubs/
'   POST /Handler.ashx    the multipart upload of WebClient.UploadFile: saved in FOLDER/Recibidos
'   GET  /MsgGrd.ashx     a notice: IDRc, TipEvnRc and Msg appended to FOLDER/MsgGrd.log
'   GET  /UnZip.ashx      unpacks FOLDER/Recibidos/ArchZip into the folder FOLDER/ID
' FOLDER is the first argument; without it, STR_Srv under the current folder.
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Text

Public Module STR_Srv

    Private _Fldr As String 'Carpeta de los datos recibidos

    Sub Main(ByVal Args() As String)
        Srv_Ini(If(Args.Length > 0, Args(0), Path.Combine(Environment.CurrentDirectory, "STR_Srv")))
        Console.WriteLine("STR_Srv escuchando en el puerto 8085; datos en {0}", _Fldr)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    'Empieza a atender en el puerto 8085; lo recibido queda en Fldr
    Public Function Srv_Ini(ByVal Fldr As String) As HttpListener
        _Fldr = Fldr
        Directory.CreateDirectory(Path.Combine(_Fldr, "Recibidos"))
        Dim Lsn As New HttpListener
        Lsn.Prefixes.Add("http://*:8085/")
        Lsn.Start()
        Dim Hilo As New Threading.Thread(Sub() Atender(Lsn))
        Hilo.IsBackground = True
        Hilo.Start()
        Return Lsn
    End Function

    Private Sub Atender(ByVal Lsn As HttpListener)
        While Lsn.IsListening
            Dim Ctx As HttpListenerContext
            Try
                Ctx = Lsn.GetContext()
            Catch ex As Exception
                Exit Sub
            End Try
            Dim Res As String = "OK"
            Dim Qry = Ctx.Request.QueryString
            Try
                Select Case Ctx.Request.Url.AbsolutePath.ToLowerInvariant()
                    Case "/riccfg/cfg.xml"
                        Ctx.Response.ContentType = "text/xml"
                        Res = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "cfg.xml"))
                    Case "/handler.ashx"
                        Arch_Grd(Ctx.Request)
                    Case "/msggrd.ashx"
                        File.AppendAllText(Path.Combine(_Fldr, "MsgGrd.log"),
                            String.Join(vbTab, Now.ToString("s"), Qry("IDRc"), Qry("TipEvnRc"), Qry("Msg")) & vbLf)
                    Case "/unzip.ashx"
                        Dim Dst As String = Path.Combine(_Fldr, Path.GetFileName(Qry("ID")))
                        Directory.CreateDirectory(Dst)
                        Using Zip As ZipArchive = ZipFile.OpenRead(Path.Combine(_Fldr, "Recibidos", Path.GetFileName(Qry("ArchZip"))))
                            For Each Ent As ZipArchiveEntry In Zip.Entries
                                Ent.ExtractToFile(Path.Combine(Dst, Ent.Name), True)
                            Next
                        End Using
                    Case Else
                        Ctx.Response.StatusCode = 404
                        Res = "No encontrado"
                End Select
            Catch ex As Exception
                Ctx.Response.StatusCode = 500
                Res = ex.Message
            End Try
            Console.WriteLine("{0} {1} {2}", Ctx.Request.HttpMethod, Ctx.Request.Url, Ctx.Response.StatusCode)
            Dim Buf() As Byte = Encoding.UTF8.GetBytes(Res)
            Ctx.Response.OutputStream.Write(Buf, 0, Buf.Length)
            Ctx.Response.Close()
        End While
    End Sub

    'Guarda el archivo de un envío multipart/form-data en Recibidos
    Private Sub Arch_Grd(ByVal Req As HttpListenerRequest)
        Dim Dat() As Byte
        Using Mem As New MemoryStream
            Req.InputStream.CopyTo(Mem)
            Dat = Mem.ToArray()
        End Using
        ' Latin-1 keeps one character a byte, so positions in the text are positions in Dat
        Dim Txt As String = Encoding.GetEncoding(28591).GetString(Dat)
        Dim Lim As String = "--" & Req.ContentType.Substring(Req.ContentType.IndexOf("boundary=") + 9)
        Dim IniCab As Integer = Txt.IndexOf(Lim)
        Dim IniDat As Integer = Txt.IndexOf(vbCrLf & vbCrLf, IniCab) + 4
        Dim Nom As String = Txt.Substring(IniCab, IniDat - IniCab)
        Nom = Nom.Substring(Nom.IndexOf("filename=""") + 10)
        Nom = Path.GetFileName(Nom.Substring(0, Nom.IndexOf(""""c)))
        Dim FinDat As Integer = Txt.IndexOf(vbCrLf & Lim, IniDat)
        Using Arch As FileStream = File.Create(Path.Combine(_Fldr, "Recibidos", Nom))
            Arch.Write(Dat, IniDat, FinDat - IniDat)
        End Using
    End Sub

End Module
