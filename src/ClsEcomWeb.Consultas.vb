Imports HtmlAgilityPack

Partial Public Class ClsEcomWeb

    ''' <summary>
    ''' Pide el estado de cuenta (P010_01) y devuelve el HTML de la respuesta para leer el cupo.
    ''' </summary>
    Public Function PedirResumen(dni As Integer, tipoDoc As Integer, jurisdiccion As String) As String
        AsegurarLogin()
        'BuscarAgente.asp con el documento del agente
        Dim dic = New Dictionary(Of String, String)
        dic("Param01") = dni.ToString
        dic("R1") = OPC_RESUMEN
        Post(Ruta("BuscarAgente.asp"), dic)
        dic = New Dictionary(Of String, String)
        dic("Param01") = dni.ToString
        dic("Param02") = tipoDoc.ToString
        dic("Param03") = jurisdiccion
        dic("Param10") = Me._asociacion
        dic("cOpc") = OPC_RESUMEN
        dic("NDoc") = dni.ToString
        dic("TDoc") = tipoDoc.ToString
        dic("Jur") = jurisdiccion
        dic("Aso") = Me._asociacion
        Dim sPage1 = Post(Ruta("P010_01.asp"), dic)
        If EsPaginaLogin(sPage1) Then
            InvalidarSesion()
            AsegurarLogin()
            sPage1 = Post(Ruta("P010_01.asp"), dic)
        End If
        Return sPage1
    End Function

    ''' <summary>
    ''' Método secundario para obtener el cupo, a partir de los períodos mensuales de P051_01.
    ''' </summary>
    Public Function ObtenerCupoP051(dni As Integer, tipoDoc As Integer, jurisdiccion As String) As ClsEcomCupo
        AsegurarLogin()
        'BuscarAgente.asp - Trae la info del agente basado en el nro de documento
        Dim dic = New Dictionary(Of String, String)
        dic("Param01") = dni.ToString
        dic("R1") = OPC_ALTA
        Post(Ruta("BuscarAgente.asp"), dic)
        'P051_01.asp - Trae el listado de períodos mensuales con su estado de cuenta corriente
        dic = New Dictionary(Of String, String)
        dic("Param01") = dni.ToString
        dic("Param02") = tipoDoc.ToString
        dic("Param10") = Me._asociacion
        Dim sPage1 = Post(Ruta("P051_01.asp"), dic)
        If EsPaginaLogin(sPage1) Then
            InvalidarSesion()
            AsegurarLogin()
            sPage1 = Post(Ruta("P051_01.asp"), dic)
        End If
        'Obtengo el cupo total y lo que se lleva en el mes
        Dim cupoTotal = ExtraerCupo(sPage1, jurisdiccion)
        Dim subtotal = ExtraerSubtotalMes(sPage1, jurisdiccion, Date.Today.Month, Date.Today.Year)
        'Al cupo total se le resta lo usado en el mes, y le sacamos 1 que es por las dudas.
        Dim cupoDisponible = cupoTotal - subtotal - 1D
        If cupoDisponible < 0D Then cupoDisponible = 0D
        Return New ClsEcomCupo(dni, cupoTotal, subtotal, cupoDisponible) With {.Origen = OPC_CUPO}
    End Function

    ''' <summary>
    ''' Consulta las operaciones del agente (P008_01) y devuelve el HTML de la respuesta.
    ''' </summary>
    Public Function ConsultarOperaciones(dni As Integer, tipoDoc As Integer, jurisdiccion As String) As String
        AsegurarLogin()
        Dim dic = New Dictionary(Of String, String)
        dic("Param01") = dni.ToString
        dic("Param02") = tipoDoc.ToString
        dic("Param03") = jurisdiccion
        dic("Param10") = Me._asociacion
        Return Post(Ruta("P008_01.asp"), dic)
    End Function

End Class
