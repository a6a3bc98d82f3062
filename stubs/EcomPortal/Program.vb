' Stand-in for the ECOM portal (see Portal.vb): starts it on 127.0.0.1 and runs until stopped.
' EcomPortal.exe [--puerto 8089] [--usuario OPERADOR] [--clave CLAVE] [--asociacion 92] [--agentes agentes.txt]
Module Program

    Sub Main(args As String())
        Dim opciones As New Dictionary(Of String, String) From {
            {"--puerto", "8089"}, {"--usuario", "OPERADOR"}, {"--clave", "CLAVE"}, {"--asociacion", "92"},
            {"--agentes", IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "agentes.txt")}}
        For i = 0 To args.Length - 2 Step 2
            opciones(args(i)) = args(i + 1)
        Next
        Dim portal As New Portal(CInt(opciones("--puerto")), opciones("--usuario"), opciones("--clave"), opciones("--asociacion"), opciones("--agentes"))
        portal.Iniciar()
        Console.WriteLine("Stand-in de ECOM en " & portal.Url & "  usuario=" & opciones("--usuario") & " clave=" & opciones("--clave") & " asociacion=" & opciones("--asociacion"))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

End Module
