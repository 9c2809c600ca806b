Imports Xunit

''' <summary>The launcher's start: which names it takes, its window, and cancelling.</summary>
Public Class VentanaTests

    <Fact>
    Public Sub NombreNoReconocido_TerminaSinVentanaNiRed()
        ' The name has no product token, so the launcher must quit with no window and no request,
        ' even though an installer sits beside it.
        Lanzamiento.Probar("Setup.exe",
            Sub(vLanzamiento As Lanzamiento)
                vLanzamiento.PonerInstalador("CONTASOL")
                vLanzamiento.Iniciar(vLanzamiento.ProxyMudo())

                Assert.True(vLanzamiento.Fin(30))
                Assert.Equal(0, vLanzamiento.CodigoSalida)
                ' Fin reads the display's windows on each poll while it waits, so windows seen
                ' during that wait would be recorded here.
                Assert.Empty(vLanzamiento.VentanasVistas)
                Assert.False(vLanzamiento.ProxyLlamado())
                Assert.Equal("", vLanzamiento.Salida)
            End Sub)
    End Sub

    <Fact>
    Public Sub Ventana_MuestraElProductoConEspacios()
        ' Lanzamiento is used directly rather than through Probar, as the launcher is not meant to
        ' end in this test.
        Using vLanzamiento As New Lanzamiento("TicTac_Fichaje_Setup.exe")
            vLanzamiento.Iniciar(vLanzamiento.ProxyMudo())

            Assert.True(vLanzamiento.EsperarVentana("Instalación de TICTAC FICHAJE"))
            Assert.Contains("El programa de instalación de TICTAC FICHAJE se está preparando. El asistente le guiará durante el resto del proceso de instalación. Espere por favor.", vLanzamiento.VentanasVistas)
            ' Underscores in the file name become spaces in the product shown.
            Assert.Contains("Descargando: TICTAC FICHAJE.exe", vLanzamiento.VentanasVistas)
            Assert.Contains("Cancelar", vLanzamiento.VentanasVistas)
            ' The silent proxy never answers, so the download keeps waiting and the launcher keeps
            ' running.
            Assert.False(vLanzamiento.Fin(0))
        End Using
    End Sub

    <Fact>
    Public Sub Cancelar_PreguntaYSoloSiCierra()
        Const VENTANA As String = "Instalación de TICTAC FICHAJE"
        Const PREGUNTA As String = "TICTAC_FICHAJE - Asistente de instalación"
        Using vLanzamiento As New Lanzamiento("TicTac_Fichaje_Setup.exe")
            vLanzamiento.Iniciar(vLanzamiento.ProxyMudo())
            Assert.True(vLanzamiento.EsperarVentana(VENTANA))
            ' The download starts once the window is shown; a key sent earlier can leave Mono's focus astray.
            Assert.True(vLanzamiento.ProxyLlamado(30))

            Assert.True(vLanzamiento.Teclear("Escape", VENTANA, PREGUNTA))
            ' Answering No closes the question; the launcher must still be running 2 seconds
            ' later, with its window visible.
            Assert.True(vLanzamiento.Pulsar("No"))
            Assert.False(vLanzamiento.Fin(2))
            ' 0 seconds means a single check of the windows visible now.
            Assert.True(vLanzamiento.EsperarVentana(VENTANA, 0))

            Assert.True(vLanzamiento.Teclear("Escape", VENTANA, PREGUNTA))
            ' Return on the question box must end the launcher, with code 0 and no installer
            ' started.
            Assert.True(vLanzamiento.Teclear("Return", PREGUNTA))
            Assert.True(vLanzamiento.Fin(30))
            Assert.Equal(0, vLanzamiento.CodigoSalida)
            Assert.Equal("", vLanzamiento.Salida)
        End Using
    End Sub

End Class
