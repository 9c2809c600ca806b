Imports System.ComponentModel
Imports System.Net
Imports System.IO

''' <summary>
''' Decides whether the installer named by V_Aplicacion can run from beside this launcher or must be
''' downloaded first, then starts it. Once it has tried to start the installer, it ends the whole
''' application.
''' </summary>
Public Class Clase_Lanzador_Instalador
    '*** Defino el Evento 
    Public Event prgEstado(Iniciar As Boolean, Total As Integer)

    Private V_Aplicacion As String
    ''' <summary>
    ''' Zero selects the default installer instance; any other value selects the 360 command line in
    ''' prc_EjecutarInstalacion.
    ''' </summary>
    Private V_Es360 As Integer
    Private V_RutaInstalacion As String
    Private V_RutaActual As String
    Private BackGround As BackgroundWorker
    ''' <summary>
    ''' Receives e.Result when the worker completes. prc_LanzarProceso never assigns Datos.Result.
    ''' </summary>
    Private ResultadoBackGround As Boolean = False
    ''' <summary>
    ''' Raised just before a download starts, so that only the first progress event reports the
    ''' total size.
    ''' </summary>
    Private IniciaDescarga As Boolean = False

    Public Sub New()
        V_Aplicacion = ""
        V_Es360 = 0
        V_RutaInstalacion = ""
        V_RutaActual = ""
    End Sub


    '************************************************************************************************************************
    '*** Lanzo el Proceso en Background ya que si no el control WebBrowser no permite navega entre dos UserControl
    '************************************************************************************************************************
    Public Sub prc_LanzarProcesoBackground(Aplicacion As String, Es360 As Integer, RutaInstalacion As String, RutaActual As String)

        ' Kept in fields because the DoWork handler takes no parameters and reads these values
        ' from here.
        Me.V_Aplicacion = Aplicacion
        Me.V_Es360 = Es360
        Me.V_RutaInstalacion = RutaInstalacion
        Me.V_RutaActual = RutaActual

        BackGround = New BackgroundWorker

        AddHandler BackGround.DoWork, AddressOf prc_LanzarProceso

        AddHandler BackGround.RunWorkerCompleted, AddressOf BackgroundWorker_RunWorkerCompleted

        AddHandler BackGround.ProgressChanged, AddressOf BackgroundWorker_ProgressChanged
        ' Run the backgroundworker
        BackGround.RunWorkerAsync()

        ' Pumps messages until the worker stops, so the caller blocks while the UI stays
        ' responsive. DownloadFileAsync returns at once, so the loop can end before the download
        ' finishes.
        Do
            Application.DoEvents()
        Loop While BackGround.IsBusy

        ' The worker is finished by now, so detaching its handlers leaves no references on it.
        RemoveHandler BackGround.DoWork, AddressOf prc_LanzarProceso
        RemoveHandler BackGround.RunWorkerCompleted, AddressOf BackgroundWorker_RunWorkerCompleted
        RemoveHandler BackGround.ProgressChanged, AddressOf BackgroundWorker_ProgressChanged


    End Sub

    Private Sub BackgroundWorker_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ResultadoBackGround = e.Result
    End Sub

    Private Sub BackgroundWorker_ProgressChanged(sender As System.Object, e As ProgressChangedEventArgs)

    End Sub


    '**********************************************************************************************************************************
    '** Proceso de comprobación y lanzamiento. 
    '** Si el fichero está en la misma ruta del programa a desinstalar lo lanzamos ahí, si no lo descargamos en el Background
    '**********************************************************************************************************************************
    Private Sub prc_LanzarProceso(sender As Object, Datos As DoWorkEventArgs)

        ' Builds the launcher's folder with a trailing backslash. For example,
        ' "C:\App\Lanzador.exe" splits into C:, App and Lanzador.exe; every part except the last
        ' is joined, giving "C:\App\".
        Dim Ruta As String = System.Windows.Forms.Application.ExecutablePath
        Dim Partes As String() = Ruta.Split("\")
        Dim RutaEjecucion As String = ""
        Dim RutaDescargas As String
        For i As Integer = 0 To Partes.Count - 2
            RutaEjecucion = RutaEjecucion & Partes(i) & "\"
        Next

        ' Ends in a backslash like RutaEjecucion, so the two folders can be compared as plain
        ' strings. The comparison is case-sensitive.
        RutaDescargas = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) & "\Downloads\"

        ' The local copy is used only when the launcher is not running from Downloads and the
        ' installer exists beside it. V_RutaActual then points at that folder.
        If RutaDescargas <> RutaEjecucion AndAlso System.IO.File.Exists(RutaEjecucion & V_Aplicacion & ".exe") Then
            V_RutaActual = RutaEjecucion
            Call prc_EjecutarInstalacion()
        Else
            Dim WClient As New WebClient
            ' Bypasses any cached copy so the installer is fetched fresh.
            WClient.CachePolicy = New System.Net.Cache.RequestCachePolicy(System.Net.Cache.RequestCacheLevel.NoCacheNoStore)
            IniciaDescarga = True

            AddHandler WClient.DownloadProgressChanged, AddressOf prc_DescargaProgreso

            AddHandler WClient.DownloadFileCompleted, Sub()
                                                          prc_DescargaCompletada()
                                                      End Sub

            ' Saves the file to the same V_RutaActual & V_Aplicacion & ".exe" path that
            ' prc_EjecutarInstalacion later starts, so V_RutaActual must end in a separator.
            WClient.DownloadFileAsync(New Uri("https://downloads.example/2021/Instalaciones/" & V_Aplicacion & ".exe"), V_RutaActual & V_Aplicacion & ".exe")
        End If


    End Sub


    '**********************************************************************************************************************************
    '** Progreso del proceso de descarga
    '**********************************************************************************************************************************
    Private Sub prc_DescargaProgreso(sender As Object, e As DownloadProgressChangedEventArgs)

        '*** MUESTRO Estado del Proceso
        If IniciaDescarga Then
            ' The first event passes the total size; every event after that passes the bytes
            ' received so far, through the same event.
            RaiseEvent prgEstado(True, e.TotalBytesToReceive)
            IniciaDescarga = False
        End If

        RaiseEvent prgEstado(False, e.BytesReceived)

    End Sub


    '**********************************************************************************************************************************
    '** Proceso de descarga completada. Ejecuto la instalación
    '**********************************************************************************************************************************
    Private Sub prc_DescargaCompletada()
        ' Runs whatever the download outcome. If the file is missing, Process.Start throws and the
        ' Catch below shows the message.
        Call prc_EjecutarInstalacion()
    End Sub


    '**********************************************************************************************************************************
    '** Ejecuto la instalación localizada en la misma ruta que el programa lanzador
    '**********************************************************************************************************************************
    Private Sub prc_EjecutarInstalacion()
        ' Whether the start succeeds or fails, the End statement after this block terminates the
        ' application.
        Try
            Dim ejecutable As Process
            If Me.V_Es360 = 0 Then
                ejecutable = Process.Start(V_RutaActual & V_Aplicacion & ".exe", "/instance=default")
            Else
                ' The properties inside /v use backslash-escaped quotes. For example, with
                ' V_Aplicacion "Gestion" and V_RutaInstalacion "C:\P", the command line is
                ' /instance=1 /v"IS_360=1 MYPRODUCTNAME=\"Gestion 360\" INSTALLDIR=\"C:\P\"".
                ejecutable = Process.Start(V_RutaActual & V_Aplicacion & ".exe", "/instance=1 /v""IS_360=1 MYPRODUCTNAME=\""" & V_Aplicacion & " 360\"" INSTALLDIR=\""" & V_RutaInstalacion & "\""""")
            End If

        Catch ex As Exception
            ' The same download message is shown for any failure to start the installer, including
            ' when the local copy exists.
            MsgBox("Ha habido un problema con la descarga de los ficheros necesarios para la instalación. " & vbNewLine & vbNewLine & "Vuelve a intentarlo en unos minutos.", MsgBoxStyle.Exclamation, "Instalación de " & V_Aplicacion)
        End Try

        End

    End Sub

End Class
