Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' Runs the built launcher as a user does: a copy under a product's file name, in a folder of its own (no product token and
''' no "360" in its name, as Mono shows the launcher the folders' names too), started with mono from that folder with
''' MONO_IOMAP=all, a HOME of its own and an Xvfb display of its own, so that keys reach only its windows.
''' </summary>
Public NotInheritable Class Lanzamiento
    Implements IDisposable

    Private Shared ReadOnly Raiz As String = fnc_Raiz(AppContext.BaseDirectory)
    Private Shared ReadOnly Configuracion As String = Path.GetFileName(Path.GetDirectoryName(AppContext.BaseDirectory.TrimEnd("/"c)))
    Private Shared ReadOnly Instalador As String = Path.Combine(fnc_Binarios("stubs/Instalador"), "Instalador.exe")

    Public ReadOnly Carpeta As String
    Public ReadOnly Casa As String
    ''' <summary>The names of every visible window seen while the launcher was watched.</summary>
    Public ReadOnly VentanasVistas As New HashSet(Of String)

    Private ReadOnly vNombre As String
    Private ReadOnly vErrores As New Text.StringBuilder
    Private vVentanas As New Dictionary(Of String, String)
    Private vPantalla As String
    Private vXvfb As Process
    Private vLanzador As Process
    Private vSalida As Task(Of String)
    Private vServidor As Process
    Private vProxyMudo As TcpListener

    ''' <summary>Copies the launcher under Nombre; HOME gets a Downloads folder unless ConDescargas is False.</summary>
    Public Sub New(Nombre As String, Optional ConDescargas As Boolean = True)
        Dim vId As String
        Do
            vId = Guid.NewGuid().ToString("N")
        Loop While vId.Contains("360")
        vNombre = Nombre
        Carpeta = Path.Combine(Path.GetTempPath(), "lanzador-" & vId)
        Casa = Path.Combine(Carpeta, "casa")
        Directory.CreateDirectory(If(ConDescargas, Path.Combine(Casa, "Downloads"), Casa))
        For Each vFichero As String In Directory.GetFiles(fnc_Binarios("src"))
            File.Copy(vFichero, Path.Combine(Carpeta, Path.GetFileName(vFichero).Replace("LanzadorInstalador.exe", Nombre)))
        Next
    End Sub

    ''' <summary>
    ''' Runs Prueba on a new launch of Nombre; again, up to 3 times in all, when Mono itself crashed on its way out: after End,
    ''' a finalizer of its Windows Forms (Control.DoubleBuffer) now and then throws and the process ends with 255 instead of 0.
    ''' </summary>
    Public Shared Sub Probar(Nombre As String, Prueba As Action(Of Lanzamiento), Optional ConDescargas As Boolean = True)
        For vIntento As Integer = 1 To 3
            Using vLanzamiento As New Lanzamiento(Nombre, ConDescargas)
                Try
                    Prueba(vLanzamiento)
                    Return
                Catch ex As Exception When vIntento < 3 AndAlso vLanzamiento.vErrores.ToString().Contains("DoubleBuffer.Finalize")
                End Try
            End Using
        Next
    End Sub

    ''' <summary>Puts the installer stand-in beside the launcher as Producto.exe.</summary>
    Public Sub PonerInstalador(Producto As String)
        File.Copy(Instalador, Path.Combine(Carpeta, Producto & ".exe"))
    End Sub

    ''' <summary>A proxy that takes connections and never answers, so that a download stays waiting. Returns its URL.</summary>
    Public Function ProxyMudo() As String
        vProxyMudo = New TcpListener(IPAddress.Loopback, 0)
        vProxyMudo.Start()
        Return "http://127.0.0.1:" & CType(vProxyMudo.LocalEndpoint, IPEndPoint).Port
    End Function

    ''' <summary>Waits up to Segundos for a connection to the silent proxy. True when one came.</summary>
    Public Function ProxyLlamado(Optional Segundos As Integer = 0) As Boolean
        Return fnc_Esperar(Segundos, Function() vProxyMudo.Pending())
    End Function

    ''' <summary>Starts the download server stand-in with the installer stand-in under each product's name. Returns its URL.</summary>
    Public Function ServirDescargas(ParamArray Productos As String()) As String
        Dim vFicheros As String = Path.Combine(Carpeta, "servidor")
        Directory.CreateDirectory(vFicheros)
        For Each vProducto As String In Productos
            File.Copy(Instalador, Path.Combine(vFicheros, vProducto & ".exe"))
        Next
        Dim vLibre As New TcpListener(IPAddress.Loopback, 0)
        vLibre.Start()
        Dim vPuerto As String = CType(vLibre.LocalEndpoint, IPEndPoint).Port.ToString()
        vLibre.Stop()
        Dim vCertificado As String = Path.Combine(Carpeta, "downloads.example.crt")
        vServidor = fnc_Arrancar("mono", Nothing, Path.Combine(fnc_Binarios("stubs/ServidorDescargas"), "ServidorDescargas.exe"), vFicheros, vPuerto, vCertificado)
        vServidor.StandardOutput.ReadLine()
        ' The launcher trusts the server's certificate from Mono's user store under its HOME.
        fnc_Ejecutar("cert-sync", "--user", vCertificado)
        Return "http://127.0.0.1:" & vPuerto
    End Function

    ''' <summary>Stops the download server stand-in and returns the requests it logged.</summary>
    Public Function Peticiones() As String
        vServidor.Kill()
        Return vServidor.StandardOutput.ReadToEnd()
    End Function

    ''' <summary>Starts the launcher on a new Xvfb display, its downloads going through the given http_proxy.</summary>
    Public Sub Iniciar(Proxy As String)
        vXvfb = fnc_Arrancar("Xvfb", Nothing, "-displayfd", "1", "-nolisten", "tcp", "-screen", "0", "1024x768x24")
        vPantalla = ":" & vXvfb.StandardOutput.ReadLine()
        vLanzador = fnc_Arrancar("mono", Proxy, vNombre)
        vSalida = vLanzador.StandardOutput.ReadToEndAsync()
    End Sub

    ''' <summary>Waits up to Segundos for the launcher to end, and then for the last lines of its standard error. True when it ended.</summary>
    Public Function Fin(Segundos As Integer) As Boolean
        Return fnc_Esperar(Segundos, Function() vLanzador.HasExited) AndAlso vLanzador.WaitForExit(Timeout.Infinite)
    End Function

    Public ReadOnly Property CodigoSalida As Integer
        Get
            Return vLanzador.ExitCode
        End Get
    End Property

    ''' <summary>What the launcher, and the installer it started, wrote to the standard output; read once the launcher ended.</summary>
    Public ReadOnly Property Salida As String
        Get
            Return vSalida.Result
        End Get
    End Property

    ''' <summary>Waits up to Segundos for a visible window of that exact name.</summary>
    Public Function EsperarVentana(Nombre As String, Optional Segundos As Integer = 30) As Boolean
        Return fnc_Esperar(Segundos, Function() vVentanas.ContainsValue(Nombre))
    End Function

    ''' <summary>
    ''' Gives window Sobre the focus and presses Tecla, until window Espera shows or, without Espera, until Sobre is gone. Mono
    ''' takes a window's focus only from a new X FocusIn (after a message box none would come), so the focus goes first to
    ''' PointerRoot (1).
    ''' </summary>
    Public Function Teclear(Tecla As String, Sobre As String, Optional Espera As String = Nothing) As Boolean
        Return fnc_Repetir(Sobre, Espera, Sub(vId As String)
                                              fnc_Xdotool("windowfocus", "1")
                                              fnc_Xdotool("windowfocus", vId)
                                              fnc_Xdotool("key", Tecla)
                                          End Sub)
    End Function

    ''' <summary>Clicks the button of that text until it is gone.</summary>
    Public Function Pulsar(Boton As String) As Boolean
        Return fnc_Repetir(Boton, Nothing, Sub(vId As String) fnc_Xdotool("mousemove", "--window", vId, "5", "5", "click", "1"))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each vProceso As Process In {vLanzador, vServidor, vXvfb}
            If vProceso IsNot Nothing AndAlso Not vProceso.HasExited Then vProceso.Kill(True)
        Next
        vProxyMudo?.Stop()
        Try
            Directory.Delete(Carpeta, True)
        Catch ex As IOException
        End Try
    End Sub

    ''' <summary>
    ''' Does Accion on window Sobre until window Espera shows or, without Espera, until Sobre is gone. A key or a click sent as
    ''' soon as a window is mapped can be lost, so it is done again, up to 10 times.
    ''' </summary>
    Private Function fnc_Repetir(Sobre As String, Espera As String, Accion As Action(Of String)) As Boolean
        For vIntento As Integer = 1 To 10
            If EsperarVentana(Sobre, 3) Then Accion(vVentanas.First(Function(v) v.Value = Sobre).Key)
            If fnc_Esperar(3, Function() If(Espera Is Nothing, Not vVentanas.ContainsValue(Sobre), vVentanas.ContainsValue(Espera))) Then Return True
        Next
        Return False
    End Function

    ''' <summary>Reads the display's visible windows and tests Condicion every 200 ms, for up to Segundos. Its last value.</summary>
    Private Function fnc_Esperar(Segundos As Integer, Condicion As Func(Of Boolean)) As Boolean
        Dim vLimite As Date = Date.Now.AddSeconds(Segundos)
        Do
            vVentanas = New Dictionary(Of String, String)
            For Each vId As String In fnc_Xdotool("search", "--onlyvisible", "--name", ".").Split(ControlChars.Lf, StringSplitOptions.RemoveEmptyEntries)
                vVentanas(vId) = fnc_Xdotool("getwindowname", vId).TrimEnd(ControlChars.Lf)
                VentanasVistas.Add(vVentanas(vId))
            Next
            If Condicion() OrElse Date.Now > vLimite Then Return Condicion()
            Thread.Sleep(200)
        Loop
    End Function

    Private Function fnc_Xdotool(ParamArray Argumentos As String()) As String
        Return fnc_Ejecutar("xdotool", Argumentos)
    End Function

    ''' <summary>Runs Programa as fnc_Arrancar does, waits for its end and returns its standard output.</summary>
    Private Function fnc_Ejecutar(Programa As String, ParamArray Argumentos As String()) As String
        Using vProceso As Process = fnc_Arrancar(Programa, Nothing, Argumentos)
            Dim vTexto As String = vProceso.StandardOutput.ReadToEnd()
            vProceso.WaitForExit()
            Return vTexto
        End Using
    End Function

    ''' <summary>Starts Programa in the launcher's folder, with its HOME, MONO_IOMAP=all, the display and the given http_proxy.</summary>
    Private Function fnc_Arrancar(Programa As String, Proxy As String, ParamArray Argumentos As String()) As Process
        Dim vInicio As New ProcessStartInfo(Programa) With {.WorkingDirectory = Carpeta, .RedirectStandardOutput = True, .RedirectStandardError = True}
        For Each vArgumento As String In Argumentos
            vInicio.ArgumentList.Add(vArgumento)
        Next
        vInicio.Environment("HOME") = Casa
        vInicio.Environment.Remove("XDG_CONFIG_HOME")
        vInicio.Environment("MONO_IOMAP") = "all"
        vInicio.Environment.Remove("http_proxy")
        If Proxy IsNot Nothing Then vInicio.Environment("http_proxy") = Proxy
        If vPantalla IsNot Nothing Then vInicio.Environment("DISPLAY") = vPantalla
        Dim vProceso As Process = Process.Start(vInicio)
        AddHandler vProceso.ErrorDataReceived, Sub(Emisor As Object, Linea As DataReceivedEventArgs)
                                                    SyncLock vErrores
                                                        vErrores.AppendLine(Linea.Data)
                                                    End SyncLock
                                                End Sub
        vProceso.BeginErrorReadLine()
        Return vProceso
    End Function

    Private Shared Function fnc_Binarios(Proyecto As String) As String
        Return Path.Combine(Raiz, Proyecto, "bin", Configuracion, "net48")
    End Function

    Private Shared Function fnc_Raiz(Carpeta As String) As String
        Do Until File.Exists(Path.Combine(Carpeta, "src", "LanzadorInstalador.vbproj"))
            Carpeta = Path.GetDirectoryName(Carpeta.TrimEnd("/"c))
        Loop
        Return Carpeta
    End Function

End Class
