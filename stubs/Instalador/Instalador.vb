'**********************************************************************************************************************************
'** STAND-IN for a product's installer, which cannot be had here. It installs nothing: it prints each argument it was given on a
'** line of its own to its standard output, and ends.
'**********************************************************************************************************************************
Module Instalador

    Sub Main(Argumentos As String())
        For Each vArgumento As String In Argumentos
            Console.WriteLine(vArgumento)
        Next
    End Sub

End Module
