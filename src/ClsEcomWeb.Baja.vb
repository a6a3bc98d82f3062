Imports System.Text.RegularExpressions
Imports HtmlAgilityPack

Partial Public Class ClsEcomWeb

    ''' <summary>
    ''' Flujo completo de baja de una operación en ECOM.
    ''' P009_02(listado previo)->localiza el checkbox por número de comprobante
    ''' ->P009_03(confirma y baja la operación con el checkbox marcado)->mensaje resultado.
    ''' El Post de baja lleva como nombre del checkbox los datos de la operación ("C<secuencia>").
    ''' </summary>
    Public Function BajaOperacion(dni As Integer, tipoDoc As Integer, jurisdiccion As String, comprobante As String) As ClsEcomResultado
        For intentos As Integer = 0 To 1
            AsegurarLogin()

            'P009_02.asp trae el listado de operaciones del agente; la baja es sobre un comprobante
            'puntual, así que se localiza la fila por su número y se anota el nombre del checkbox a marcar.
            Dim dic = New Dictionary(Of String, String)
            dic("Param01") = dni.ToString
            dic("Param02") = tipoDoc.ToString
            dic("Param03") = jurisdiccion
            dic("Param10") = Me._asociacion
            dic("cOpc") = OPC_BAJA
            Dim sP009_02 = Post(Ruta("P009_02.asp"), dic)
            If EsPaginaLogin(sP009_02) Then
                If Reintentar(sP009_02) Then Continue For
                Return ResultadoCaido()
            End If

            Dim checkOp = BuscarCheckboxPorComprobante(sP009_02, comprobante)
            If checkOp = "" Then Return New ClsEcomResultado(False, "No se encontro en ECOM la operacion con comprobante " & comprobante & " para dar de baja.")

            'P009_03.asp - Ejecuta la baja de la operación marcada
            dic = New Dictionary(Of String, String)
            dic("txtNDoc") = dni.ToString
            dic("txtTDoc") = tipoDoc.ToString
            dic("txtnJur") = jurisdiccion
            dic("txtnAso") = Me._asociacion
            dic(checkOp) = "ON"
            Dim sP009_03 = Post(Ruta("P009_03.asp"), dic)
            If PerdioCookie(sP009_03) Then                ' sesión vencida: no se gestionó la baja, re-loguear y reintentar
                If Reintentar(sP009_03) Then Continue For
                Return ResultadoCaido()
            End If
            Dim MsgEcom = ExtraerMensaje(sP009_03)
            Return New ClsEcomResultado(Not ContieneError(MsgEcom), If(MsgEcom = "", "Baja enviada. Verifique en ECOM.", MsgEcom))
        Next
        Return New ClsEcomResultado(False, "No se pudo dar de baja la operacion (sesion vencida o respuesta inesperada de ECOM).")
    End Function

    ''' <summary>
    ''' Busca en el HTML del listado la fila de operaciones y devuelve el
    ''' valor "name" del checkbox (ej: "C48604392") que corresponde al comprobante indicado.
    ''' </summary>
    Private Shared Function BuscarCheckboxPorComprobante(html As String, comprobante As String) As String
        If String.IsNullOrWhiteSpace(html) OrElse String.IsNullOrWhiteSpace(comprobante) Then Return ""

        Dim compNormalizado As String = SoloDigitosSinCeros(comprobante)
        Dim doc = New HtmlDocument()
        doc.LoadHtml(html)

        'Se toma la tabla de resultados del formulario del listado (form[@name='Formulario']).
        Dim filas = doc.DocumentNode.SelectNodes("//form[@name='Formulario']//table[contains(@class,'TablaResultados')]//tr[td]")
        If filas Is Nothing Then Return ""

        For Each Fila In filas
            Dim Col = Fila.SelectNodes("./td")
            If Col Is Nothing OrElse Col.Count < 12 Then Continue For
            If SoloDigitosSinCeros(Col(3).InnerText) <> compNormalizado Then Continue For
            Dim chk = Fila.SelectSingleNode(".//input[@type='checkbox']")
            If chk Is Nothing Then Continue For
            Dim name = chk.GetAttributeValue("name", "")
            'El nombre de cada checkbox codifica la operación ("C<secuencia>"). Filas sin checkbox marcable
            'que compartan el mismo número de comprobante se omiten: se necesita el nombre real a marcar.
            If Regex.IsMatch(name, "^C\d+$") Then Return name
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Devuelve solo los dígitos significativos de un texto, sin ceros a la izquierda. Sirve para
    ''' comparar por número de comprobante aunque tenga distinta forma de escritura ("A-0043", "43",
    ''' "00043") y para comparar jurisdicciones.
    ''' </summary>
    Private Shared Function SoloDigitosSinCeros(s As String) As String
        s = HtmlEntity.DeEntitize(If(s, ""))
        Dim digitos = New String(s.Where(Function(c) Char.IsDigit(c)).ToArray())
        digitos = digitos.TrimStart("0"c)
        Return If(digitos = "", "0", digitos)
    End Function

End Class
