'**********************************************************************************************************************************
'** STAND-IN for the download server downloads.example, which cannot be had here.
'** Uso: mono ServidorDescargas.exe <carpeta> <puerto>
'** On 127.0.0.1 and the given port it serves the files of the given folder at the launcher's path /2021/Instalaciones/<name>,
'** with Content-Length, and answers 404 for a file it lacks. The launcher reaches it through http_proxy, so a request may come in
'** proxy form (GET http://downloads.example/2021/...). Each request is written to the standard output with its status.
'**********************************************************************************************************************************
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module ServidorDescargas

    Const RUTA_INSTALACIONES As String = "/2021/Instalaciones/"

    Sub Main(Argumentos As String())
        Dim vEscucha As New TcpListener(IPAddress.Loopback, CInt(Argumentos(1)))
        vEscucha.Start()
        Console.WriteLine("Sirviendo " & Argumentos(0) & " en http://127.0.0.1:" & Argumentos(1))

        Do
            Using vCliente As TcpClient = vEscucha.AcceptTcpClient()
                prc_Atender(vCliente.GetStream(), Argumentos(0))
            End Using
        Loop
    End Sub

    Private Sub prc_Atender(vFlujo As NetworkStream, vCarpeta As String)
        Dim vLector As New StreamReader(vFlujo, Encoding.ASCII)
        Dim vPeticion As String = vLector.ReadLine()
        If vPeticion Is Nothing Then Exit Sub
        ' The headers that follow the request line are read and left aside: the answer does not depend on them.
        Do While vLector.ReadLine() <> ""
        Loop

        ' A proxy-form target holds the whole URL, an origin-form one only the path: both end up as the path.
        Dim vPartes As String() = vPeticion.Split(" "c)
        Dim vRuta As String = New Uri(New Uri("http://downloads.example"), vPartes(1)).AbsolutePath
        Dim vFichero As String = Path.Combine(vCarpeta, Path.GetFileName(vRuta))
        Dim vContenido As Byte() = New Byte() {}
        Dim vEstado As String = "404 Not Found"
        If vRuta.StartsWith(RUTA_INSTALACIONES) AndAlso File.Exists(vFichero) Then
            vContenido = File.ReadAllBytes(vFichero)
            vEstado = "200 OK"
        End If

        Console.WriteLine(vPartes(0) & " " & vRuta & " " & vEstado)
        Dim vCabecera As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 " & vEstado & vbCrLf & "Content-Length: " & vContenido.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
        vFlujo.Write(vCabecera, 0, vCabecera.Length)
        vFlujo.Write(vContenido, 0, vContenido.Length)
    End Sub

End Module
