Imports System.IO
Imports Xunit

''' <summary>The launcher's work: the product's installer, from its own folder or downloaded first, started with its arguments.</summary>
Public Class InstalacionTests

    <Fact>
    Public Sub Local_EdicionEstandar_LanzaConInstanciaPorDefecto()
        Lanzamiento.Probar("ContaSOL_Setup.exe",
            Sub(vLanzamiento As Lanzamiento)
                vLanzamiento.PonerInstalador("CONTASOL")
                ' A silent proxy is passed so that any download attempt would stay waiting and
                ' show up as a pending connection in ProxyLlamado, rather than reach a server.
                vLanzamiento.Iniciar(vLanzamiento.ProxyMudo())

                Assert.True(vLanzamiento.Fin(30))
                Assert.Equal(0, vLanzamiento.CodigoSalida)
                Assert.Equal("/instance=default" & vbLf, vLanzamiento.Salida)
                ' With its default of 0 seconds, ProxyLlamado checks once, after the launcher
                ' ended, whether any connection reached the silent proxy.
                Assert.False(vLanzamiento.ProxyLlamado())
            End Sub)
    End Sub

    <Fact>
    Public Sub Local_Edicion360_LanzaConPropiedadesDe360()
        Lanzamiento.Probar("FactuSOL_360_Setup.exe",
            Sub(vLanzamiento As Lanzamiento)
                vLanzamiento.PonerInstalador("FACTUSOL")
                vLanzamiento.Iniciar(vLanzamiento.ProxyMudo())

                Assert.True(vLanzamiento.Fin(30))
                Assert.Equal(0, vLanzamiento.CodigoSalida)
                ' Two lines mean two arguments: the edition named with 360 gets instance 1, and
                ' its properties travel together as one second argument.
                Assert.Equal("/instance=1" & vbLf & "/vIS_360=1 MYPRODUCTNAME=""FACTUSOL 360"" INSTALLDIR=""C:\Software WELTEVAN\FactuSOL""" & vbLf, vLanzamiento.Salida)
            End Sub)
    End Sub

    <Fact>
    Public Sub Descarga_EnDownloads_YLanza()
        Lanzamiento.Probar("NominaSOL_Setup.exe",
            Sub(vLanzamiento As Lanzamiento)
                vLanzamiento.Iniciar(vLanzamiento.ServirDescargas("NOMINASOL"))

                Assert.True(vLanzamiento.Fin(60))
                Assert.Equal(0, vLanzamiento.CodigoSalida)
                Assert.Equal("/instance=default" & vbLf, vLanzamiento.Salida)
                ' Peticiones kills the server before reading its log, so it is called only after
                ' Fin, when no further request can come.
                Assert.Equal("GET https://downloads.example/2021/Instalaciones/NOMINASOL.exe 200 OK" & vbLf, vLanzamiento.Peticiones())
                ' The copy saved in HOME's Downloads folder must match, byte for byte, the file
                ' the server held.
                Assert.Equal(File.ReadAllBytes(Path.Combine(vLanzamiento.Carpeta, "servidor", "NOMINASOL.exe")), File.ReadAllBytes(Path.Combine(vLanzamiento.Casa, "Downloads", "NOMINASOL.exe")))
            End Sub)
    End Sub

    <Fact>
    Public Sub DescargaFallida_AvisaYNoLanzaNada()
        Lanzamiento.Probar("GestorSOL_Setup.exe",
            Sub(vLanzamiento As Lanzamiento)
                ' With no products given, the server's folder is empty and the request gets 404.
                vLanzamiento.Iniciar(vLanzamiento.ServirDescargas())

                ' The message box has the main window's title and a single OK button.
                Assert.True(vLanzamiento.EsperarVentana("OK"))
                Assert.Equal("GET https://downloads.example/2021/Instalaciones/GESTORSOL.exe 404 Not Found" & vbLf, vLanzamiento.Peticiones())
                ' The launcher waits on the message box; pressing Return on it is what lets it
                ' end.
                Assert.True(vLanzamiento.Teclear("Return", "OK"))
                Assert.True(vLanzamiento.Fin(30))
                Assert.Equal(0, vLanzamiento.CodigoSalida)
                Assert.Equal("", vLanzamiento.Salida)
            End Sub)
    End Sub

    ''' <summary>
    ''' The earliest product of the chain wins wherever it stands in the name, in any case; without Downloads the installer is
    ''' downloaded into Documents, which is HOME under Mono.
    ''' </summary>
    <Fact>
    Public Sub Reglas_PrimerProductoDeLaCadena_SinDistinguirMayusculas_EnDocumentos()
        ' TPVSOL comes first in this name, yet CONTASOL is the one requested, so the choice
        ' follows the launcher's own product order, not the position in the name.
        Lanzamiento.Probar("tpvsol_contasol_setup.exe",
            Sub(vLanzamiento As Lanzamiento)
                vLanzamiento.Iniciar(vLanzamiento.ServirDescargas("CONTASOL", "TPVSOL"))

                Assert.True(vLanzamiento.Fin(60))
                Assert.Equal("/instance=default" & vbLf, vLanzamiento.Salida)
                Assert.Equal("GET https://downloads.example/2021/Instalaciones/CONTASOL.exe 200 OK" & vbLf, vLanzamiento.Peticiones())
                ' Without a Downloads folder under HOME, the file lands in HOME itself.
                Assert.True(File.Exists(Path.Combine(vLanzamiento.Casa, "CONTASOL.exe")))
            End Sub, ConDescargas:=False)
    End Sub

End Class
