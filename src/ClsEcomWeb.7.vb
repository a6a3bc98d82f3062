Imports HtmlAgilityPack
Imports modEntities
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web

''' <summary>
''' Cliente del portal ECOM Web para dar de ALTA y BAJA descuentos por haberes.
'''
''' Cada operacion (buscar agente, listar, confirmar, grabar) es una peticion
''' HTTP independiente, pero requiere las cookies de sesion (ASP).
''' HttpWebRequest/CookieContainer las conservan solos.
''' </summary>
Public Class ClsEcomWeb
    ' Codigos de operacion
    Public Const OPC_ALTA As String = "P008"
    Public Const OPC_BAJA As String = "P009"
    Public Const OPC_RESUMEN As String = "P010"   ' consulta de operaciones cargadas
    Public Const OPC_CUPO As String = "P051"      ' informacion del cupo

    Private ReadOnly _cookies As New CookieContainer()
    Private ReadOnly _baseUrl As String
    Private ReadOnly _usuario As String
    Private ReadOnly _clave As String
    Private ReadOnly _asociacion As String
    Private _logueado As Boolean
    ''' <summary>
    ''' This is set only in Reintentar, and nothing in this class clears it.
    ''' </summary>
    Private _servicioCaido As Boolean               ' se detecto caida y el re-login tambien fallo

    ' Timeout por request (ms).
    Public Property TimeoutMs As Integer = 60000

    ' ECOM devuelve HTML en Windows-1252 -> se decodifica con esta codificacion.
    Private Shared ReadOnly _encoding As Encoding = Encoding.GetEncoding(1252)

    ''' <param name="baseUrl">Protocolo, host y puerto del portal (las rutas /Mutuales/... se agregan solas)</param>
    Public Sub New(baseUrl As String, usuario As String, clave As String, asociacion As String)
        ' The trailing slash is removed because Ruta always starts with "/". A null base URL
        ' becomes an empty string.
        _baseUrl = (If(baseUrl, "")).TrimEnd("/"c)
        _usuario = If(usuario, "")
        _clave = If(clave, "")
        _asociacion = If(asociacion, "")
        _logueado = False
        _servicioCaido = False
        ' SecurityProtocol is process-wide, so creating any instance changes it for every request
        ' in the process.
        System.Net.ServicePointManager.SecurityProtocol =
            SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
    End Sub

    Public ReadOnly Property ServicioCaido() As Boolean
        Get
            Return _servicioCaido
        End Get
    End Property

    ''' <summary>
    ''' Indica si el login fue exitoso.
    ''' </summary>
    Public ReadOnly Property Logueado() As Boolean
        Get
            Return _logueado
        End Get
    End Property

    ''' <summary>
    ''' Intenta loguearse en ECOM. El portal no redirige al login: si falla, la
    ''' respuesta sigue siendo la misma pagina de login que se envio.
    ''' </summary>
    Public Function Login() As Boolean
        Try
            ' Traemos el formulario para tomar los campos ocultos
            Dim html As String = [Get](Ruta("login.asp"))
            Dim doc As New HtmlDocument()
            doc.LoadHtml(html)
            Dim forma As HtmlNode = doc.DocumentNode.SelectSingleNode("//form[@name='Forma1']")
            If forma Is Nothing Then
                _logueado = False
                Return False
            End If

            Dim action As String = forma.GetAttributeValue("action", "InicioSesion.asp")
            ' A relative action is placed under /Mutuales/. An action starting with "/" is used as
            ' is.
            If Not action.StartsWith("/") Then action = Ruta(action)

            Dim datos As New Dictionary(Of String, String)
            datos("txtOpe") = _usuario
            datos("txtClave") = _clave
            datos("btnEnviar1") = "Aceptar"
            ' Campos ocultos del formulario
            Dim hidden As HtmlNodeCollection = forma.SelectNodes(".//input[@type='hidden']")
            If hidden IsNot Nothing Then
                For Each n As HtmlNode In hidden
                    Dim nombre As String = n.GetAttributeValue("name", "")
                    ' Hidden fields never overwrite the user, password and button already set.
                    If nombre <> "" AndAlso Not datos.ContainsKey(nombre) Then
                        datos(nombre) = n.GetAttributeValue("value", "")
                    End If
                Next
            End If

            Dim resp As String = Post(action, datos, Ruta("login.asp"))
            ' Ok si la respuesta ya no es la pagina de login.
            _logueado = Not EsPaginaLogin(resp) AndAlso resp <> ""
            Return _logueado
        Catch ex As Exception
            _logueado = False
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Garantiza una sesion valida antes de operar. Si el login falla,
    ''' reintenta despues de un breve delay.
    ''' </summary>
    Public Sub AsegurarLogin()
        ' The flag is cleared only by InvalidarSesion or a failed Login. An expired session is
        ' detected only from page content.
        If _logueado Then Exit Sub
        If Login() Then Exit Sub
        ' Login swallows its own exceptions. Only the second failure here throws, after one
        ' 2-second pause.
        System.Threading.Thread.Sleep(2000)
        If Not Login() Then
            Throw New Exception("No se pudo iniciar sesion en ECOM. Verifique el usuario y la clave configurados.")
        End If
    End Sub

    ''' <summary>
    ''' Marca la sesion como muerta para forzar un re-login en la proxima
    ''' operacion.
    ''' </summary>
    Public Sub InvalidarSesion()
        ' Only the flag is reset. The cookies stay in the container and the next Login reuses it.
        _logueado = False
    End Sub

    ''' <summary>
    ''' Da de ALTA un pedido de descuento en ECOM. Secuencia:
    '''   1) BuscarAgente: buscar el agente.
    '''   2) P008_01: confirmar jurisdiccion y asociacion.
    '''   3) P008_02: recibir el formulario.
    '''   4) P008_03: grabar los datos de la operacion.
    ''' El texto del ECOM (txtDescripcion) lo manda el llamador ya armado en Op.
    ''' </summary>
    Public Function AltaOperacion(Op As ecom_alta) As ClsEcomResultado
        Return EjecutarAlta(Op, True, Nothing)
    End Function

    ''' <summary>
    ''' Recorre el flujo de ALTA SIN confirmar la grabacion final (no se manda
    ''' el B1 "Grabar"). Acumula en el objeto de simulacion cada paso y el
    ''' formulario que se hubiera enviado.
    ''' </summary>
    Public Function SimularAlta(Op As ecom_alta) As ClsEcomSimulacion
        Dim sim As New ClsEcomSimulacion()
        Dim r As ClsEcomResultado = EjecutarAlta(Op, False, sim)
        sim.Exito = r.Exito
        sim.Mensaje = r.Mensaje
        Return sim
    End Function

    ''' <summary>
    ''' Cuerpo del ALTA, comun a la operacion real y a la simulacion. Si
    ''' grabar=False se corta justo antes de confirmar (nunca manda B1); si
    ''' grabar=True manda la confirmacion real. Si hay Sim loguea cada paso.
    ''' </summary>
    Private Function EjecutarAlta(Op As ecom_alta, grabar As Boolean, Sim As ClsEcomSimulacion) As ClsEcomResultado
        Dim dni_s As String = Op.dni.ToString()              ' agente (siempre como DNI)
        Dim nJ_s As String = Op.jurisdiccion
        ' This loop allows at most two passes. Continue For restarts the whole flow from login and
        ' BuscarAgente. A second failure that still asks to retry ends the loop and reaches the
        ' generic failure below.
        For intento = 0 To 1
            AsegurarLogin()
            If Sim IsNot Nothing Then Sim.Paso("Login", "OK contra " & _baseUrl)

            ' Paso 1: buscar agente (P008)
            Dim d1 As New Dictionary(Of String, String)
            d1("Param01") = dni_s               ' DNI del agente
            d1("R1") = OPC_ALTA                 ' opcion (P008)
            Dim r1 As String = Post(Ruta("BuscarAgente.asp"), d1)
            If EsPaginaLogin(r1) Then
                ' Reintentar returns False only when ECOM shows its service-down notice and a
                ' fresh login also fails. In that case ServicioCaido stays True.
                If Reintentar(r1) Then Continue For
                Return ResultadoCaido()
            End If
            ' Param02 = tipodoc del agente (si falta se usa el de la operacion).
            Dim tipoDoc_s As String = GetInputValue(r1, "Param02")
            ' GetInputValue returns only a run of digits. A missing or non-numeric Param02 falls
            ' back to the operation's document type.
            If tipoDoc_s = "" Then tipoDoc_s = Op.tipo_doc.ToString
            Dim nAso_s As String = GetInputValue(r1, "Param10")
            If nAso_s = "" Then nAso_s = _asociacion
            If Sim IsNot Nothing Then
                Sim.Paso("BuscarAgente", "Param02=" & tipoDoc_s & " Param10=" & nAso_s)
                Sim.HtmlAgente = ExtraerMensaje(r1)
            End If

            ' Paso 2: confirmar jurisdiccion y asociacion (P008_01)
            Dim d2 As New Dictionary(Of String, String)
            d2("Param01") = dni_s               ' DNI del agente
            d2("Param02") = tipoDoc_s           ' tipodoc del agente
            ' Step 2 sends the configured association as Param10. Step 3 sends the value read from
            ' BuscarAgente instead.
            d2("Param10") = _asociacion         ' asociacion
            d2("cOpc") = OPC_ALTA               ' opcion (P008)
            Dim r2 As String = Post(Ruta("P008_01.asp"), d2)
            If EsPaginaLogin(r2) Then
                If Reintentar(r2) Then Continue For
                Return ResultadoCaido()
            End If
            If Sim IsNot Nothing Then Sim.Paso("P008_01", "OK")

            ' Paso 3: recibir el formulario para grabar (P008_02)
            Dim d3 As New Dictionary(Of String, String)
            d3("Param01") = dni_s               ' DNI del agente
            d3("Param02") = tipoDoc_s           ' tipodoc del agente
            d3("Param03") = nJ_s                ' jurisdiccion
            d3("Param04") = _asociacion         ' asociacion
            d3("Param10") = nAso_s              ' nAso (de BuscarAgente)
            Dim r3 As String = Post(Ruta("P008_02.asp"), d3)
            If EsPaginaLogin(r3) Then
                If Reintentar(r3) Then Continue For
                Return ResultadoCaido()
            End If
            If Sim IsNot Nothing Then Sim.Paso("P008_02", "OK")

            Dim d As New Dictionary(Of String, String)
            d("txtNDoc") = dni_s
            d("txtnJuri") = nJ_s
            d("txtTDoc") = tipoDoc_s            ' tipodoc
            d("txtnAso") = _asociacion          ' asociacion
            d("txtConceptos") = Op.concepto
            d("txtProveedor") = Op.proveedor
            d("txtComprobante") = Op.comprobante
            ' Day and month are sent without leading zeros, for example 5 and 3.
            d("txtDia") = Op.vencimiento.Day.ToString
            d("txtMes") = Op.vencimiento.Month.ToString
            d("txtAnio") = Op.vencimiento.Year.ToString
            ' The amount travels split into an integer part and a separately supplied decimal
            ' part.
            d("txtImpCuota") = Op.entero.ToString
            d("txtDecimal") = Op.deci
            d("txtCantCuotas") = Op.nro_cuotas.ToString
            d("txtDescripcion") = Op.descripcion   ' texto del ECOM (lo arma el llamador)
            d("B1") = "Grabar"                  ' boton de confirmacion

            ' In simulation the three earlier steps really are posted to ECOM. Only P008_03 is
            ' skipped, and the result is always success here.
            If Not grabar Then
                ' Modo solo-prueba: el formulario queda completo en Sim.Payload,
                ' pero la confirmacion NO se manda al servidor.
                If Sim IsNot Nothing Then
                    Sim.Payload = d
                    Sim.Paso("P008_03", "NO ENVIADO (simulacion)")
                End If
                Return New ClsEcomResultado(True, "Simulacion completa. Se llego hasta el paso de grabar sin confirmar la operacion.")
            End If

            ' Paso 4: confirmar la grabacion (P008_03)
            Dim r As String = Post(Ruta("P008_03.asp"), d)

            ' Si se perdio la cookie, el ALTA no se grabo aunque el HTML suene OK.
            If PerdioCookie(r) Then
                If Reintentar(r) Then Continue For
                Return ResultadoCaido()
            End If

            Dim mensaje As String = ExtraerMensaje(r)
            ' Success is decided only by the absence of error keywords in the page text. An empty
            ' page counts as success and gets the generic "verify" message.
            Dim ok As Boolean = Not ContieneError(mensaje)
            Return New ClsEcomResultado(ok, If(mensaje = "", "Operacion enviada. Verifique en ECOM.", mensaje))
        Next
        Return New ClsEcomResultado(False, "No se pudo grabar la operacion (sesion vencida o respuesta inesperada de ECOM).")
    End Function

    ''' <summary>
    ''' Da de BAJA una operacion existente en ECOM. Requiere ubicar primero la
    ''' operacion por su comprobante en la grilla del listado (P009_02) para
    ''' obtener el nombre del checkbox (C..) a marcar.
    ''' </summary>
    Public Function BajaOperacion(dni As Integer, tipoDoc As Integer, jurisdiccion As String, comprobante As String) As ClsEcomResultado
        For intento = 0 To 1
            AsegurarLogin()

            ' Paso 1: listar las operaciones del agente (P009_02)
            Dim d1 As New Dictionary(Of String, String)
            d1("Param01") = dni.ToString                     ' dni
            d1("Param02") = tipoDoc.ToString              ' tipo doc
            d1("Param03") = jurisdiccion                    ' jurisdiccion
            d1("Param10") = _asociacion                ' asociacion
            d1("cOpc") = OPC_BAJA                    ' opcion (P009)
            Dim r1 As String = Post(Ruta("P009_02.asp"), d1)
            If EsPaginaLogin(r1) Then
                If Reintentar(r1) Then Continue For
                Return ResultadoCaido()
            End If

            ' Buscar el checkbox de la fila cuyo comprobante coincide.
            Dim checker As String = BuscarCheckboxPorComprobante(r1, comprobante)
            ' A voucher that is not found returns at once, with no retry and no relogin.
            If checker = "" Then Return New ClsEcomResultado(False, "No se encontro en ECOM la operacion con comprobante " & comprobante & " para dar de baja.")

            ' Paso 2: enviar la confirmacion de baja (P009_03)
            Dim d2 As New Dictionary(Of String, String)
            d2("txtNDoc") = dni.ToString                 ' dni
            d2("txtTDoc") = tipoDoc.ToString             ' tipo doc
            d2("txtnJur") = jurisdiccion                    ' jurisdiccion
            d2("txtnAso") = _asociacion                ' asociacion
            ' The checkbox value is sent as "ON", the way a browser posts a checked box here.
            d2(checker) = "ON"                             ' checkbox de la operacion
            Dim r2 As String = Post(Ruta("P009_03.asp"), d2)

            ' As in ALTA, the final step checks for a lost cookie instead of the login page.
            If PerdioCookie(r2) Then
                If Reintentar(r2) Then Continue For
                Return ResultadoCaido()
            End If

            Dim mensaje As String = ExtraerMensaje(r2)
            Dim ok As Boolean = Not ContieneError(mensaje)
            Return New ClsEcomResultado(ok, If(mensaje = "", "Baja enviada. Verifique en ECOM.", mensaje))
        Next
        Return New ClsEcomResultado(False, "No se pudo dar de baja la operacion (sesion vencida o respuesta inesperada de ECOM).")
    End Function

    ''' <summary>
    ''' Obtiene el estado del cupo del agente. Prefiere parsear la grilla de
    ''' cupos que ECOM ya calculo (P010_01). Si esa pagina no da el resultado
    ''' esperado cae al flujo P051.
    ''' </summary>
    Public Function ObtenerCupo(dni As Integer, tipoDoc As Integer, jurisdiccion As String) As ClsEcomCupo
        AsegurarLogin()
        ' PedirResumen calls AsegurarLogin again, which returns at once once logged in. A Nothing
        ' result means the table was unusable and P051 is used instead.
        Dim c As ClsEcomCupo = ExtraerCupoDeTablaCupos(PedirResumen(dni, tipoDoc, jurisdiccion), dni, jurisdiccion)
        If c IsNot Nothing Then Return c
        ' Fallback: flujo P051.
        Return ObtenerCupoP051(dni, tipoDoc, jurisdiccion)
    End Function

    ''' <summary>
    ''' Flujo de "Consulta de operaciones cargadas" (opcion P010): dos pasos.
    '''   1) BuscarAgente: buscar el agente con la opcion P010.
    '''   2) P010_01: listado de las operaciones cargadas y cupos del agente.
    ''' Devuelve el HTML del ultimo paso.
    ''' </summary>
    Public Function PedirResumen(dni As Integer, tipoDoc As Integer, jurisdiccion As String) As String
        AsegurarLogin()

        ' Paso 1: buscar agente (P010)
        Dim d00 As New Dictionary(Of String, String)
        d00("Param01") = dni.ToString
        d00("R1") = OPC_RESUMEN
        ' The response is ignored. This call only precedes P010_01 in the flow and is not checked
        ' for a login page.
        Post(Ruta("BuscarAgente.asp"), d00)

        ' Paso 2: listado de cuotas para ver los cupos disponibles (P010_01)
        Dim d1 As New Dictionary(Of String, String)
        d1("Param01") = dni.ToString                 ' dni
        d1("Param02") = tipoDoc.ToString              ' tipo doc
        d1("Param03") = jurisdiccion                 ' jurisdiccion
        d1("Param10") = _asociacion                 ' asociacion
        d1("cOpc") = OPC_RESUMEN
        ' The same agent data is sent again under a second set of field names.
        d1("NDoc") = dni.ToString
        d1("TDoc") = tipoDoc.ToString
        d1("Jur") = jurisdiccion
        d1("Aso") = _asociacion
        Dim r As String = Post(Ruta("P010_01.asp"), d1)

        ' Caso borde: sesion vencida en el momento -> 1 reintento.
        If EsPaginaLogin(r) Then
            InvalidarSesion()
            AsegurarLogin()
            r = Post(Ruta("P010_01.asp"), d1)
        End If
        Return r
    End Function

    ''' <summary>
    ''' Respaldo de ObtenerCupo si P010_01 no devuelve la grilla de cupos:
    '''   1) BuscarAgente: fija en la sesion el agente, sin parsear nada.
    '''   2) P051_01: pantalla con la informacion de cupos por jurisdiccion y
    '''      el "Cupo disponible a la fecha".
    ''' </summary>
    Public Function ObtenerCupoP051(dni As Integer, tipoDoc As Integer, jurisdiccion As String) As ClsEcomCupo
        AsegurarLogin()

        ' Paso 1: buscar agente, opcion P008
        Dim d1 As New Dictionary(Of String, String)
        d1("Param01") = dni.ToString                 ' dni
        ' This flow searches the agent with the ALTA option, although the result is tagged with
        ' OPC_CUPO.
        d1("R1") = OPC_ALTA
        Post(Ruta("BuscarAgente.asp"), d1)

        ' Paso 2: informacion del cupo (P051_01)
        Dim d2 As New Dictionary(Of String, String)
        d2("Param01") = dni.ToString                 ' dni
        d2("Param02") = tipoDoc.ToString              ' tipo doc
        d2("Param10") = _asociacion                 ' asociacion
        Dim resp As String = Post(Ruta("P051_01.asp"), d2)

        ' Caso borde: sesion vencida en el momento -> 1 reintento.
        If EsPaginaLogin(resp) Then
            InvalidarSesion()
            AsegurarLogin()
            resp = Post(Ruta("P051_01.asp"), d2)
        End If

        Dim cupoTotal As Decimal = ExtraerCupo(resp, jurisdiccion)
        ' The subtotal is always taken for the current month and year of the local clock.
        Dim subTotalMesActual As Decimal = ExtraerSubtotalMes(resp, jurisdiccion, Date.Today.Month, Date.Today.Year)
        ' Worked example: a total of 15.000,00 and 4.200,50 used this month gives 15000 - 4200.50
        ' - 1 = 10799.50. Any negative result is clamped to zero on the next line.
        Dim cupoDisponible As Decimal = Decimal.Subtract(Decimal.Subtract(cupoTotal, subTotalMesActual), 1D)
        If cupoDisponible < 0 Then cupoDisponible = 0

        Return New ClsEcomCupo(dni, cupoTotal, subTotalMesActual, cupoDisponible) With {.Origen = OPC_CUPO}
    End Function


    ''' <summary>
    ''' Lista las operaciones cargadas de un agente (paso previo para elegir la
    ''' que se quiere dar de baja). Devuelve el HTML de la respuesta.
    ''' </summary>
    Public Function ConsultarOperaciones(dni As Integer, tipoDoc As Integer, jurisdiccion As String) As String
        AsegurarLogin()
        Dim d As New Dictionary(Of String, String)
        d("Param01") = dni.ToString                 ' dni
        d("Param02") = tipoDoc.ToString              ' tipo doc
        d("Param03") = jurisdiccion
        d("Param10") = _asociacion                 ' asociacion
        d("cOpc") = OPC_BAJA                    ' opcion (P009)
        ' The raw HTML is returned without checking for a login or service-down page.
        Return Post(Ruta("P009_02.asp"), d)
    End Function

#Region "HTTP"

    Private Function Ruta(pagina As String) As String
        Return "/Mutuales/" & pagina.TrimStart("/"c)
    End Function

    Private Function [Get](ruta As String) As String
        Dim req As HttpWebRequest = CrearRequest(ruta, "GET", "")
        Return LeerRespuesta(req)
    End Function

    Private Function Post(ruta As String, datos As Dictionary(Of String, String)) As String
        Return Post(ruta, datos, "")
    End Function

    Private Function Post(ruta As String, datos As Dictionary(Of String, String), referer As String) As String
        Dim body As String = ArmarFormulario(datos)
        Dim req As HttpWebRequest = CrearRequest(ruta, "POST", referer)
        req.ContentType = "application/x-www-form-urlencoded"
        ' The form body is already URL-encoded, so ContentLength is taken from the encoded bytes.
        Dim bytes() As Byte = _encoding.GetBytes(body)
        req.ContentLength = bytes.Length
        Using stream As Stream = req.GetRequestStream()
            stream.Write(bytes, 0, bytes.Length)
        End Using
        Return LeerRespuesta(req)
    End Function

    Private Function CrearRequest(ruta As String, metodo As String, referer As String) As HttpWebRequest
        Dim req As HttpWebRequest = CType(WebRequest.Create(_baseUrl & ruta), HttpWebRequest)
        req.Method = metodo
        req.CookieContainer = _cookies
        req.AllowAutoRedirect = True
        req.Timeout = TimeoutMs
        req.ReadWriteTimeout = TimeoutMs
        req.UserAgent = "Mozilla/5.0 (Windows NT 10.0; Win64; x64)"
        req.AutomaticDecompression = DecompressionMethods.GZip Or DecompressionMethods.Deflate
        ' Only the login post passes a referer, and it is made absolute with the base URL.
        If referer <> "" Then req.Referer = _baseUrl & referer
        Return req
    End Function

    Private Function LeerRespuesta(req As HttpWebRequest) As String
        Dim resp As HttpWebResponse = Nothing
        Try
            resp = CType(req.GetResponse(), HttpWebResponse)
        Catch ex As WebException
            ' HTTP error statuses still return their body as text, so callers classify them by
            ' content. Only failures with no response at all are rethrown.
            resp = TryCast(ex.Response, HttpWebResponse)
            If resp Is Nothing Then Throw
        End Try
        Using resp
            Using stream As Stream = resp.GetResponseStream()
                Using sr As New StreamReader(stream, _encoding)
                    Return sr.ReadToEnd()
                End Using
            End Using
        End Using
    End Function

    Private Function ArmarFormulario(datos As Dictionary(Of String, String)) As String
        Dim sb As New StringBuilder()
        For Each kv In datos
            If sb.Length > 0 Then sb.Append("&")
            ' Keys and values are encoded in Windows-1252 to match the portal, so an accented
            ' letter becomes a single %XX byte, for example "ñ" becomes "%f1".
            sb.Append(HttpUtility.UrlEncode(kv.Key, _encoding))
            sb.Append("=")
            ' A null value is sent as an empty field.
            sb.Append(HttpUtility.UrlEncode(If(kv.Value, ""), _encoding))
        Next
        Return sb.ToString()
    End Function

#End Region

#Region "Caida del servicio"

    ''' <summary>
    ''' Se llama cuando un paso devuelve pagina de login o ruptura de cookie:
    ''' deja la sesion invalida. Si ECOM avisa que el servicio esta caido,
    ''' reintenta el login una vez; si tambien falla, marca el servicio caido.
    ''' </summary>
    Private Function Reintentar(html As String) As Boolean
        If EsServicioCaido(html) Then
            InvalidarSesion()
            If Login() Then
                Return True
            Else
                _servicioCaido = True
                Return False
            End If
        End If
        InvalidarSesion()
        Return True
    End Function

    Private Function ResultadoCaido() As ClsEcomResultado
        Return New ClsEcomResultado(False, "ECOM fuera de servicio. La operacion no se cargo y queda pendiente para reintentar.", True)
    End Function

    Public Shared Function EsServicioCaido(html As String) As Boolean
        If String.IsNullOrEmpty(html) Then Return False
        ' A service outage is detected only by these two phrases, ignoring case and spacing.
        If Regex.IsMatch(html, "Aviso\s+de\s+Seguridad", RegexOptions.IgnoreCase) Then Return True
        If Regex.IsMatch(html, "Por\s+razones\s+vinculadas", RegexOptions.IgnoreCase) Then Return True
        Return False
    End Function

    Private Shared Function EsPaginaLogin(html As String) As Boolean
        If String.IsNullOrEmpty(html) Then Return False
        ' A login page is recognized by its heading text or by the Forma1 form name.
        If html.IndexOf("Ingreso al sistema", StringComparison.OrdinalIgnoreCase) <> -1 Then Return True
        If html.IndexOf("name=""Forma1""", StringComparison.OrdinalIgnoreCase) <> -1 Then Return True
        Return False
    End Function

    Private Shared Function PerdioCookie(html As String) As Boolean
        If String.IsNullOrWhiteSpace(html) Then Return True
        Dim t As String = Regex.Replace(html, "\s+", " ")
        ' Whitespace is collapsed first so the phrase matches even when it is split across lines.
        Return t.IndexOf("Se informa que", StringComparison.OrdinalIgnoreCase) <> -1
    End Function

    Private Shared Function ContieneError(texto As String) As Boolean
        If String.IsNullOrWhiteSpace(texto) Then Return False
        ' These are case-insensitive substrings, so "rechaz" covers every form of that word and
        ' "error" matches inside longer words.
        Dim errores() As String = {
            "error", "no se pudo", "no pudo", "rechaz", "invalid", "inv&aacute;lid",
            "no corresponde", "obligatorio", "no existe", "no encontrado", "sin cupo"}
        For Each e As String In errores
            If texto.IndexOf(e, StringComparison.OrdinalIgnoreCase) <> -1 Then Return True
        Next
        Return False
    End Function

#End Region

#Region "Parsing"

    Private Shared Function ExtraerMensaje(html As String) As String
        If String.IsNullOrWhiteSpace(html) Then Return ""
        Dim doc As New HtmlDocument()
        doc.LoadHtml(html)
        Dim t As String = If(doc.DocumentNode.InnerText, "")
        t = HtmlEntity.DeEntitize(t)
        t = Regex.Replace(t, "\s+", " ").Trim()
        ' The message is cut to 900 characters.
        If t.Length > 900 Then t = t.Substring(0, 900)
        Return t
    End Function

    Private Shared Function GetInputValue(html As String, nombre As String) As String
        If String.IsNullOrEmpty(html) OrElse String.IsNullOrEmpty(nombre) Then Return ""
        Dim m As Match = Regex.Match(html,
                    Regex.Escape(nombre) & "[^>]*?(?:value\s*=\s*[""']?)(\d+)",
                    RegexOptions.IgnoreCase)
        If m.Success Then Return m.Groups(1).Value
        m = Regex.Match(html,
                    "name\s*=\s*[""']" & Regex.Escape(nombre) & "[""'][^>]*?value\s*=\s*[""']?(\d+)",
                    RegexOptions.IgnoreCase)
        If m.Success Then Return m.Groups(1).Value
        Return ""
    End Function

    ''' <summary>
    ''' Busca en la grilla del listado la fila cuyo nro. de comprobante
    ''' coincide y devuelve el nombre del checkbox de baja (C..).
    ''' </summary>
    Private Shared Function BuscarCheckboxPorComprobante(html As String, comprobante As String) As String
        If String.IsNullOrWhiteSpace(html) OrElse String.IsNullOrWhiteSpace(comprobante) Then Return ""
        Dim buscado As String = SoloDigitosSinCeros(comprobante)
        Dim doc As New HtmlDocument()
        doc.LoadHtml(html)
        Dim filas As HtmlNodeCollection = doc.DocumentNode.SelectNodes(
            "//form[@name='Formulario']//table[contains(@class,'TablaResultados')]//tr[td]")
        If filas Is Nothing Then Return ""
        For Each fila As HtmlNode In filas
            Dim celdas As HtmlNodeCollection = fila.SelectNodes("./td")
            ' Rows with fewer than 12 cells, such as headers and totals, are skipped. Column index
            ' 3 holds the voucher number.
            If celdas Is Nothing OrElse celdas.Count < 12 Then Continue For
            ' Both sides are compared as digits without leading zeros, so "A-000123" matches
            ' "123".
            If SoloDigitosSinCeros(celdas(3).InnerText) <> buscado Then Continue For
            Dim chk As HtmlNode = fila.SelectSingleNode(".//input[@type='checkbox']")
            If chk Is Nothing Then Continue For
            Dim nombre As String = chk.GetAttributeValue("name", "")
            ' Only checkbox names of the form C followed by digits are accepted. Otherwise the
            ' search continues with later rows.
            If Regex.IsMatch(nombre, "^C\d+$") Then Return nombre
        Next
        Return ""
    End Function

    Private Shared Function SoloDigitosSinCeros(s As String) As String
        s = HtmlEntity.DeEntitize(If(s, ""))
        Dim d As String = New String(s.Where(Function(c) Char.IsDigit(c)).ToArray())
        d = d.TrimStart("0"c)
        ' No digits, or only zeros, both normalize to "0".
        Return If(d = "", "0", d)
    End Function

    Private Shared Function NormalizarTexto(html As String) As String
        If String.IsNullOrEmpty(html) Then Return ""
        ' Carriage returns are replaced, and all whitespace runs then collapse to one space so
        ' labels match across line breaks.
        Dim t As String = HtmlEntity.DeEntitize(html).Replace(vbCr, " ")
        Return Regex.Replace(t, "\s+", " ")
    End Function

    Private Shared Function ParsearImporte(s As String) As Decimal
        If String.IsNullOrWhiteSpace(s) Then Return 0D
        Dim d As Decimal
        ' The text is in Argentine format, so dots are thousands separators and the comma is the
        ' decimal mark. Example: "1.234,56" becomes "1234.56", which parses to 1234.56. A dot used
        ' as a decimal mark is removed too, so "12.50" becomes 1250. Unparseable text gives 0.
        If Decimal.TryParse(s.Replace(".", "").Replace(",", "."),
                            Globalization.NumberStyles.Any,
                            Globalization.CultureInfo.InvariantCulture,
                            d) Then Return d
        Return 0D
    End Function

    ''' <summary>
    ''' Parsea la respuesta de P010_01 (tabla TablaCupos) y devuelve el
    ''' ClsEcomCupo de la jurisdiccion pedida. Nothing = no hay tabla de cupos
    ''' valida, o no esta la jurisdiccion pedida para ese agente.
    ''' </summary>
    Private Shared Function ExtraerCupoDeTablaCupos(html As String,
                                                    dni As Integer,
                                                    jurisdiccion As String) As ClsEcomCupo
        If String.IsNullOrWhiteSpace(html) Then Return Nothing
        Dim doc As New HtmlAgilityPack.HtmlDocument()
        doc.LoadHtml(html)
        Dim tablaCupos As HtmlAgilityPack.HtmlNode =
                doc.DocumentNode.SelectSingleNode("//table[contains(@class,'TablaCupos')]")
        If tablaCupos Is Nothing Then Return Nothing
        Dim filas As HtmlAgilityPack.HtmlNodeCollection = tablaCupos.SelectNodes(".//tr")
        If filas Is Nothing Then Return Nothing
        Dim jurSolo As String = SoloDigitosSinCeros(jurisdiccion)
        Dim cupos As New List(Of ClsEcomCupo)
        Dim actual As ClsEcomCupo = Nothing
        For Each tr As HtmlAgilityPack.HtmlNode In filas
            Dim celdas As HtmlAgilityPack.HtmlNodeCollection = tr.SelectNodes("./td")
            If celdas Is Nothing OrElse celdas.Count = 0 Then Continue For
            Dim concepto As String = Limpiar(celdas(0).InnerText)
            ' A single-cell row opens a new jurisdiction block. For example, "12 - Educacion"
            ' gives code "12" and name "Educacion". Rows before the first such row are ignored.
            If celdas.Count = 1 Then
                Dim m As Match = Regex.Match(concepto, "^\s*(\d+)\s*-\s*(.*)$")
                actual = New ClsEcomCupo(dni, 0D, 0D, 0D) With {.Origen = OPC_RESUMEN}
                If m.Success Then
                    actual.Jurisdiccion = m.Groups(1).Value
                    actual.JurisdiccionNombre = m.Groups(2).Value.Trim()
                Else
                    actual.JurisdiccionNombre = concepto
                End If
                cupos.Add(actual)
            ElseIf actual IsNot Nothing AndAlso celdas.Count >= 2 Then
                Dim importe As Decimal = ParsearImporte(Limpiar(celdas(1).InnerText))
                Dim porcentaje As Decimal = 0D
                If celdas.Count >= 3 Then porcentaje = ParsearImporte(Limpiar(celdas(2).InnerText).Replace("%", ""))
                ' The order of these checks matters. A label containing both "afectado" and
                ' "Disponible" is stored as SubtotalUsado.
                If concepto.IndexOf("Cupo Haber", StringComparison.OrdinalIgnoreCase) >= 0 Then
                    actual.CupoTotal = importe
                ElseIf concepto.IndexOf("afectado", StringComparison.OrdinalIgnoreCase) >= 0 Then
                    actual.SubtotalUsado = importe
                ElseIf concepto.IndexOf("Disponible", StringComparison.OrdinalIgnoreCase) >= 0 Then
                    actual.CupoDisponible = importe
                    actual.PorcentajeDisponible = porcentaje
                End If
            End If
        Next
        If cupos.Count = 0 Then Return Nothing
        ' Resolucion del cupo correcto: match exacto por codigo de jurisdiccion.
        ' Si no se encuentra la jurisdiccion pedida (y hay mas de una), se
        ' devuelve Nothing y el llamador cae en el fallback.
        Dim elegido As ClsEcomCupo = cupos.Find(Function(c) SoloDigitosSinCeros(c.Jurisdiccion) = jurSolo)
        ' With only one block, it is used even if its code differs from the requested one.
        If elegido Is Nothing AndAlso cupos.Count = 1 Then elegido = cupos(0)
        If elegido Is Nothing Then Return Nothing
        ' Si parseo en cero, tratamos como inseguro (el llamador decidira).
        If elegido.CupoTotal = 0D AndAlso elegido.CupoDisponible = 0D Then Return Nothing
        Return elegido
    End Function

    Private Shared Function Limpiar(s As String) As String
        s = HtmlEntity.DeEntitize(If(s, ""))
        Return Regex.Replace(s, "\s+", " ").Trim()
    End Function

    Private Shared Function ExtraerCupo(html As String, jurisdiccion As String) As Decimal
        Dim t As String = NormalizarTexto(html)
        Dim m As Match = Regex.Match(t,
                    "Jurisdicci[óo]n\s*" & Regex.Escape(jurisdiccion) & "(?!\d)",
                    RegexOptions.IgnoreCase)
        If Not m.Success Then Return 0D

        ' La sección de la jurisdicción, donde vive el "Cupo disponible".
        Dim seccion As String = t.Substring(m.Index, Math.Min(9000, t.Length - m.Index))
        Dim iDisp As Integer = seccion.IndexOf("Cupo disponible a", StringComparison.OrdinalIgnoreCase)
        If iDisp < 0 Then Return 0D

        ' El importe del cupo disponible sigue inmediatamente al label.
        Dim despues As String = seccion.Substring(iDisp, Math.Min(800, seccion.Length - iDisp))
        ' The first amount in 0.000,00 format within 800 characters after the label is taken.
        Dim mImporte As Match = Regex.Match(despues, "\d{1,3}(?:\.\d{3})*,\d{2}")
        If mImporte.Success Then Return ParsearImporte(mImporte.Value)
        Return 0D
    End Function

#End Region

    ''' <summary>
    ''' Extrae el subtotal usado del mes pedido: busca en la seccion de la
    ''' jurisdiccion el Sub Total de ese mes. Si no aparece devuelve cero.
    ''' </summary>
    Private Shared Function ExtraerSubtotalMes(html As String, jurisdiccion As String, mes As Integer, anio As Integer) As Decimal
        Dim t As String = NormalizarTexto(html)
        Dim m As Match = Regex.Match(t,
                    "Jurisdicci[óo]n\s*" & Regex.Escape(jurisdiccion) & "(?!\d)",
                    RegexOptions.IgnoreCase)
        If Not m.Success Then Return 0D

        ' La sección de la jurisdicción (hasta la próxima "Jurisdicción <nro>").
        Dim seccion As String = t.Substring(m.Index, Math.Min(20000, t.Length - m.Index))
        ' The search starts at index 1 so the heading at position 0, which belongs to this
        ' section, is not found again. The +1 on the next line restores the offset.
        Dim mNext As Match = Regex.Match(seccion.Substring(1), "Jurisdicci[óo]n\s*\d+", RegexOptions.IgnoreCase)
        If mNext.Success Then seccion = seccion.Substring(0, mNext.Index + 1)

        ' El último importe tras el label es el Sub Total del mes.
        Dim labelMes As String = "Sub Total de " &
                New DateTime(anio, mes, 1).ToString("MMMM", New System.Globalization.CultureInfo("es-AR")) &
                " del " & anio
        Dim iMes As Integer = seccion.IndexOf(labelMes, StringComparison.OrdinalIgnoreCase)
        If iMes < 0 Then Return 0D
        Dim despues As String = seccion.Substring(iMes, Math.Min(800, seccion.Length - iMes))
        Dim importes As MatchCollection = Regex.Matches(despues, "\d{1,3}(?:\.\d{3})*,\d{2}")
        If importes.Count = 0 Then Return 0D
        ' Several amounts can follow the label within 800 characters. The last one is taken as the
        ' subtotal.
        Return ParsearImporte(importes(importes.Count - 1).Value)
    End Function

End Class
