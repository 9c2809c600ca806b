''' <summary>
''' Identifies from its own executable file name which application to install and whether it is the
''' "360" edition, then fills the window's icon and texts and hands the work to a
''' Clase_Lanzador_Instalador instance. Load runs the identification, configures controls and
''' subscribes to the prgEstado event. Shown then starts the background process with the application
''' name, the edition flag, the target folder and the working folder. Progress comes back through
''' prgEstado, which moves each update onto the UI thread before touching the progress bar.
''' </summary>
Public Class Form_Lanzador_Instalador


#Region "Delegados y Eventos"

    ''' <summary>
    ''' Matches prgEstado's signature, so prgEstado can pass itself to Me.Invoke when it is called
    ''' from another thread.
    ''' </summary>
    Public Delegate Sub prgEstadoDelegate(ByVal Iniciar As Boolean, ByVal Total As Integer)

#End Region

#Region "Variables privadas"

    Dim V_MiClase As Clase_Lanzador_Instalador
    Dim V_Aplicacion As String
    ''' <summary>
    ''' 1 when the executable's file name contains "360", otherwise 0; no other values are assigned.
    ''' </summary>
    Dim V_Es360 As Integer
    Dim V_Carpeta_Instalacion As String
    ''' <summary>
    ''' Working folder with a trailing backslash: Downloads, else My Documents, else the
    ''' executable's own folder.
    ''' </summary>
    Dim V_Carpeta_Actual As String

    ''' <summary>
    ''' Built in prc_ConfigurarControles; used only by the cancel confirmation in botSAL_Click.
    ''' </summary>
    Dim V_MensajeSalir As String
    Dim V_MensajeSalirTitulo As String

#End Region

#Region "Métodos de Eventos"

    Private Sub Form_Lanzador_Instalador_Load(sender As Object, e As EventArgs) Handles Me.Load
        Call prc_IdentificarInstalador()

        ' If no known name matched, V_Aplicacion is still Nothing, which VB string comparison
        ' treats as equal to "", so the process ends before anything else is created.
        If V_Aplicacion = "" Then End

        V_MiClase = New Clase_Lanzador_Instalador
        Call prc_ConfigurarControles()
        ' The handler is attached in Load, before Shown starts the background work, so no progress
        ' event is raised before the form listens.
        AddHandler V_MiClase.prgEstado, AddressOf prgEstado

    End Sub
    Private Sub Form_Lanzador_Instalador_Shown(sender As Object, e As EventArgs) Handles Me.Shown


        ' Runs in Shown rather than Load so the window is already visible when progress updates
        ' begin to arrive.
        V_MiClase.prc_LanzarProcesoBackground(V_Aplicacion, V_Es360, V_Carpeta_Instalacion, V_Carpeta_Actual)
    End Sub

#End Region

#Region "Métodos Privados"

    Private Sub prc_ConfigurarControles()
        Dim vIcono As Drawing.Icon = Nothing

        ' Some names share an icon; a name without a case leaves vIcono Nothing and the form keeps
        ' its designer icon.
        Select Case V_Aplicacion
            Case "CONTASOL"
                vIcono = My.Resources.ContaSOL

            Case "ESTIMASOL"
                vIcono = My.Resources.ContaSOL

            Case "FACTUSOL"
                vIcono = My.Resources.FactuSOL

            Case "GESTORSOL"
                vIcono = My.Resources.FactuSOL

            Case "NOMINASOL"
                vIcono = My.Resources.NominaSOL

            Case "TICTAC_FICHAJE"
                vIcono = My.Resources.tictac_fichaje

            Case "TPVSOL"
                vIcono = My.Resources.TpvSOL

        End Select

        If vIcono IsNot Nothing Then
            img_ICO.BackgroundImage = vIcono.ToBitmap
            Me.Icon = vIcono
        End If


        ' The caption and both labels must contain the "[APLICACION]" placeholder from the
        ' designer; underscores become spaces for display.
        Me.Text = Me.Text.Replace("[APLICACION]", V_Aplicacion.Replace("_", " "))
        lblINFC1.Text = lblINFC1.Text.Replace("[APLICACION]", V_Aplicacion.Replace("_", " "))
        lblINFC2.Text = lblINFC2.Text.Replace("[APLICACION]", V_Aplicacion.Replace("_", " "))

        V_MensajeSalir = "¿Estás seguro de que deseas cancelar la instalación de " + V_Aplicacion.Replace("_", " ") + "?"
        ' The dialog title keeps the raw name, underscores included.
        V_MensajeSalirTitulo = V_Aplicacion + " - Asistente de instalación"

    End Sub
    Private Sub botSAL_Click(sender As Object, e As EventArgs) Handles botSAL.Click
        If MsgBox(V_MensajeSalir, MsgBoxStyle.Question + MsgBoxStyle.YesNo, V_MensajeSalirTitulo) = MsgBoxResult.Yes Then
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' The background work raises this event off the UI thread. With Iniciar True, Total becomes
    ''' the bar's maximum, or 0 when the size is unknown (-1). Otherwise Total is an absolute position. For example, if Value is 30 and
    ''' Total is 45, the bar is incremented by 15.
    ''' </summary>
    Private Sub prgEstado(Iniciar As Boolean, Total As Integer)
        ' Invoke is synchronous, so the background thread waits until the bar has been updated.
        If prgEST.InvokeRequired Then
            Dim d As New prgEstadoDelegate(AddressOf prgEstado)
            Me.Invoke(d, New Object() {Iniciar, Total})
        Else
            If Iniciar = True Then
                prgEST.Maximum = Math.Max(Total, 0)
                prgEST.Value = 0
            Else
                ' ProgressBar.Increment clamps the result to Minimum and Maximum, so a Total above
                ' Maximum leaves the bar full.
                prgEST.Increment(Total - prgEST.Value)
                ' Forces an immediate repaint, because the calling thread stays blocked until this
                ' call returns.
                prgEST.Refresh()
            End If
        End If
    End Sub
    Private Sub prc_IdentificarInstalador()
        Dim vInstalador As String = System.Windows.Forms.Application.ExecutablePath
        ' For "D:\temp\setup_360.exe" the parts are "D:", "temp" and "setup_360.exe"; the last
        ' part is the file name.
        Dim vSeparadores() As String = vInstalador.Split("\"c)
        Dim vNombreAplicacion As String = vSeparadores(vSeparadores.Count - 1)

        V_Carpeta_Actual = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) + "\Downloads\"
        If IO.Directory.Exists(V_Carpeta_Actual) = False Then
            V_Carpeta_Actual = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\"
        End If

        If IO.Directory.Exists(V_Carpeta_Actual) = False Then
            V_Carpeta_Actual = ""
            ' Rebuilds the executable's folder from every part except the file name, e.g.
            ' "D:\temp\" from the example above.
            For i = 0 To vSeparadores.Count - 2
                V_Carpeta_Actual += vSeparadores(i) + "\"
            Next
        End If

        ' Case-sensitive check on the file name only, not on the folders above it.
        If vNombreAplicacion.Contains("360") Then
            V_Es360 = 1
        Else
            V_Es360 = 0
        End If

        ' The first name found in the upper-cased file name wins, in this order; each match also
        ' fixes the installation folder on drive C.
        If vNombreAplicacion.ToUpper.Contains("CONTASOL") Then
            V_Aplicacion = "CONTASOL"
            V_Carpeta_Instalacion = "C:\Software WELTEVAN\ContaSOL"

        ElseIf vNombreAplicacion.ToUpper.Contains("ESTIMASOL") Then
            V_Aplicacion = "ESTIMASOL"
            V_Carpeta_Instalacion = "C:\Software WELTEVAN\EstimaSOL"

        ElseIf vNombreAplicacion.ToUpper.Contains("FACTUSOL") Then
            V_Aplicacion = "FACTUSOL"
            V_Carpeta_Instalacion = "C:\Software WELTEVAN\FactuSOL"

        ElseIf vNombreAplicacion.ToUpper.Contains("GESTORSOL") Then
            V_Aplicacion = "GESTORSOL"
            V_Carpeta_Instalacion = "C:\Software WELTEVAN\GestorSOL"

        ElseIf vNombreAplicacion.ToUpper.Contains("NOMINASOL") Then
            V_Aplicacion = "NOMINASOL"
            V_Carpeta_Instalacion = "C:\Software WELTEVAN\NominaSOL"

        ElseIf vNombreAplicacion.ToUpper.Contains("TICTAC_FICHAJE") Then
            V_Aplicacion = "TICTAC_FICHAJE"
            V_Carpeta_Instalacion = "C:\Software WELTEVAN\TICTAC FICHAJE"

        ElseIf vNombreAplicacion.ToUpper.Contains("TPVSOL") Then
            V_Aplicacion = "TPVSOL"
            V_Carpeta_Instalacion = "C:\Software WELTEVAN\TpvSOL"
        End If

    End Sub
    ''' <summary>
    ''' Enumerates the product codes registered with Windows Installer through late-bound COM and
    ''' returns True as soon as one contains the code for the current application and edition.
    ''' </summary>
    Private Function fnc_AplicacionInstalada() As Boolean

        Dim WindowsInstaller As Object = CreateObject("WindowsInstaller.Installer")
        Dim Products As Object = WindowsInstaller.Products
        For Each vCodProduto As String In Products
            ' An error while checking one entry is ignored and the loop moves on to the next
            ' product.
            Try
                Select Case V_Aplicacion
                    Case "CONTASOL"
                        ' Each application has one code for V_Es360 = 0 and another for V_Es360 =
                        ' 1.
                        If V_Es360 = 0 Then
                            If vCodProduto.ToUpper.Contains("{85C468DA-F5E3-46A5-9B33-115FE49F0317}") Then Return True
                        ElseIf V_Es360 = 1 Then
                            If vCodProduto.ToUpper.Contains("{62DCB543-B52B-431B-A363-59F486F81365}") Then Return True
                        End If

                    Case "ESTIMASOL"
                        If V_Es360 = 0 Then
                            If vCodProduto.ToUpper.Contains("{FA4C7995-2BC8-4373-AF61-2C9B63A6014C}") Then Return True
                        ElseIf V_Es360 = 1 Then
                            If vCodProduto.ToUpper.Contains("{315564BC-0DAC-46C9-901D-769097CD0F6B}") Then Return True
                        End If

                    Case "FACTUSOL"
                        If V_Es360 = 0 Then
                            If vCodProduto.ToUpper.Contains("{1D100E38-FA60-4729-9F7D-4F1F5644DC9D}") Then Return True
                        ElseIf V_Es360 = 1 Then
                            If vCodProduto.ToUpper.Contains("{7A227804-FC37-4D1F-9AB1-297F4EA6D2A2}") Then Return True
                        End If

                    Case "GESTORSOL"
                        If V_Es360 = 0 Then
                            If vCodProduto.ToUpper.Contains("{F896F095-A4C0-48B1-8CBE-9ABA68C32679}") Then Return True
                        ElseIf V_Es360 = 1 Then
                            If vCodProduto.ToUpper.Contains("{008A4C1F-A8FB-47E2-8DEA-8EA01DA3D9A2}") Then Return True
                        End If

                    Case "NOMINASOL"
                        If V_Es360 = 0 Then
                            If vCodProduto.ToUpper.Contains("{CBF8DDA1-5456-4B76-9BA9-CCC346A3C6D8}") Then Return True
                        ElseIf V_Es360 = 1 Then
                            If vCodProduto.ToUpper.Contains("{F1A6D7D2-8FCB-4928-8B67-61F1583C1BF9}") Then Return True
                        End If

                    Case "TICTAC_FICHAJE"
                        If V_Es360 = 0 Then
                            If vCodProduto.ToUpper.Contains("{8AC66134-683D-4BC8-8764-7D7230DE28EE}") Then Return True
                        ElseIf V_Es360 = 1 Then
                            If vCodProduto.ToUpper.Contains("{51A41318-05AB-47E5-BB35-A5C99F0CA712}") Then Return True
                        End If

                    Case "TPVSOL"
                        If V_Es360 = 0 Then
                            If vCodProduto.ToUpper.Contains("{91B5CD52-3C44-45AD-99E9-BA2DCD763FAD}") Then Return True
                        ElseIf V_Es360 = 1 Then
                            If vCodProduto.ToUpper.Contains("{F253972E-B01D-43ED-B18A-02BA37EDAF5E}") Then Return True
                        End If

                End Select
            Catch ex As Exception

            End Try

        Next

        ' Reached when no product matched, including when V_Aplicacion matches no case.
        Return False

    End Function

#End Region


End Class
