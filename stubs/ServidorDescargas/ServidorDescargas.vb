'**********************************************************************************************************************************
'** STAND-IN for the download server downloads.example, which cannot be had here.
'** Uso: mono ServidorDescargas.exe <carpeta> <puerto> <certificado>
'** On 127.0.0.1 and the given port it serves the files of the given folder at the launcher's path /2021/Instalaciones/<name>,
'** with Content-Length, and answers 404 for a file it lacks. The launcher reaches it through http_proxy: an https request comes
'** as CONNECT, and the request inside that tunnel is read over TLS with a new self-signed certificate for downloads.example,
'** made with openssl and written (PEM) to <certificado> for the client to trust; a plain http one comes in proxy form
'** (GET http://downloads.example/2021/...). Each request is written to the standard output with its URL and status.
'**********************************************************************************************************************************
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports System.Text

Module ServidorDescargas

    Const RUTA_INSTALACIONES As String = "/2021/Instalaciones/"
    Private Certificado As X509Certificate2

    Sub Main(Argumentos As String())
        Certificado = fnc_Certificado(Argumentos(2))
        Dim vEscucha As New TcpListener(IPAddress.Loopback, CInt(Argumentos(1)))
        vEscucha.Start()
        Console.WriteLine("Sirviendo " & Argumentos(0) & " en 127.0.0.1:" & Argumentos(1))

        Do
            Using vCliente As TcpClient = vEscucha.AcceptTcpClient()
                prc_Atender(vCliente.GetStream(), Argumentos(0), "http://downloads.example")
            End Using
        Loop
    End Sub

    ''' <summary>Makes the certificate and its key with openssl; the certificate is written to vRuta, the rest beside it.</summary>
    Private Function fnc_Certificado(vRuta As String) As X509Certificate2
        prc_Openssl("req", "-x509", "-newkey", "rsa:2048", "-nodes", "-days", "2", "-subj", "/CN=downloads.example",
                    "-addext", "subjectAltName=DNS:downloads.example", "-keyout", vRuta & ".key", "-out", vRuta)
        ' Mono reads a PKCS#12 file only with the older encryption, not with openssl 3's default.
        prc_Openssl("pkcs12", "-export", "-keypbe", "PBE-SHA1-3DES", "-certpbe", "PBE-SHA1-3DES", "-macalg", "sha1",
                    "-passout", "pass:", "-inkey", vRuta & ".key", "-in", vRuta, "-out", vRuta & ".pfx")
        Return New X509Certificate2(vRuta & ".pfx", "")
    End Function

    Private Sub prc_Openssl(ParamArray vArgumentos As String())
        Using vOpenssl As Process = Process.Start(New ProcessStartInfo("openssl", String.Join(" ", vArgumentos)) With {.UseShellExecute = False, .RedirectStandardError = True})
            vOpenssl.StandardError.ReadToEnd()
            vOpenssl.WaitForExit()
        End Using
    End Sub

    Private Sub prc_Atender(vFlujo As Stream, vCarpeta As String, vServidor As String)
        Dim vLector As New StreamReader(vFlujo, Encoding.ASCII)
        Dim vPeticion As String = vLector.ReadLine()
        If vPeticion Is Nothing Then Exit Sub
        ' The headers that follow the request line are read and left aside: the answer does not depend on them.
        Do While vLector.ReadLine() <> ""
        Loop

        Dim vPartes As String() = vPeticion.Split(" "c)
        If vPartes(0) = "CONNECT" Then
            Dim vTunel As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 200 Connection established" & vbCrLf & vbCrLf)
            vFlujo.Write(vTunel, 0, vTunel.Length)
            Using vTls As New SslStream(vFlujo)
                vTls.AuthenticateAsServer(Certificado)
                prc_Atender(vTls, vCarpeta, "https://" & vPartes(1))
            End Using
            Exit Sub
        End If

        ' A proxy-form target holds the whole URL, an origin-form one only the path.
        Dim vUrl As New Uri(New Uri(vServidor), vPartes(1))
        Dim vRuta As String = vUrl.AbsolutePath
        Dim vFichero As String = Path.Combine(vCarpeta, Path.GetFileName(vRuta))
        Dim vContenido As Byte() = New Byte() {}
        Dim vEstado As String = "404 Not Found"
        If vRuta.StartsWith(RUTA_INSTALACIONES) AndAlso File.Exists(vFichero) Then
            vContenido = File.ReadAllBytes(vFichero)
            vEstado = "200 OK"
        End If

        Console.WriteLine(vPartes(0) & " " & vUrl.ToString() & " " & vEstado)
        Dim vCabecera As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 " & vEstado & vbCrLf & "Content-Length: " & vContenido.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
        vFlujo.Write(vCabecera, 0, vCabecera.Length)
        vFlujo.Write(vContenido, 0, vContenido.Length)
    End Sub

End Module
