Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports HtmlAgilityPack

Partial Public Class ClsEcomWeb
    'Las rutas viven bajo /Mutuales/
    Private Function Ruta(pagina As String) As String
        Return "/Mutuales/" & pagina.TrimStart("/"c)
    End Function

    ''' <summary>
    ''' GET contra el servidor de ECOM.
    ''' </summary>
    Private Function Get_(ruta As String) As String
        Dim req = CrearRequest(ruta, "GET", "")
        Return LeerRespuesta(req)
    End Function

    ''' <summary>
    ''' POST de un formulario con los datos indicados.
    ''' </summary>
    Private Function Post(ruta As String, datos As Dictionary(Of String, String)) As String
        Return Post(ruta, datos, "")
    End Function

    ''' <summary>
    ''' POST de un formulario, mandando el Referer de la página de origen para reproducir el flujo del navegador.
    ''' </summary>
    Private Function Post(ruta As String, datos As Dictionary(Of String, String), referer As String) As String
        Dim formData = ArmarFormulario(datos)
        Dim req = CrearRequest(ruta, "POST", referer)
        req.ContentType = "application/x-www-form-urlencoded"
        Dim bytes = _encoding.GetBytes(formData)
        req.ContentLength = bytes.Length
        Using st = req.GetRequestStream()
            st.Write(bytes, 0, bytes.Length)
        End Using
        Return LeerRespuesta(req)
    End Function

    'Arma un request con el CookieContainer compartido y los UserAgent/Referer necesarios para que ECOM acepte el POST.
    Private Function CrearRequest(ruta As String, metodo As String, referer As String) As HttpWebRequest
        Dim req = CType(WebRequest.Create(_baseUrl & ruta), HttpWebRequest)
        req.Method = metodo
        req.CookieContainer = _cookies
        req.AllowAutoRedirect = True
        'Timeout amplio: ECOM es lento y a veces tarda.
        req.Timeout = TimeoutMs
        req.ReadWriteTimeout = TimeoutMs
        req.UserAgent = "Mozilla/5.0 (Windows NT 10.0; Win64; x64)"
        req.AutomaticDecompression = DecompressionMethods.GZip Or DecompressionMethods.Deflate
        If referer <> "" Then req.Referer = _baseUrl & referer
        Return req
    End Function

    'Lee la respuesta del servidor. Si responde con error HTTP, igual devuelve el cuerpo para poder analizarlo.
    Private Function LeerRespuesta(req As HttpWebRequest) As String
        Dim res As HttpWebResponse = Nothing
        Try
            res = CType(req.GetResponse(), HttpWebResponse)
        Catch ex As WebException
            'Si hubo un error 4xx/5xx, igual devuelve el HTML para poder analizar el mensaje
            res = TryCast(ex.Response, HttpWebResponse)
            If res Is Nothing Then Throw
        End Try
        Using res
            Using st = res.GetResponseStream()
                Using sr As New StreamReader(st, _encoding)
                    Return sr.ReadToEnd()
                End Using
            End Using
        End Using
    End Function

    'Convierte el diccionario de datos en el cuerpo urlencoded de un formulario HTML.
    Private Function ArmarFormulario(datos As Dictionary(Of String, String)) As String
        Dim sb As New System.Text.StringBuilder()
        For Each par In datos
            If sb.Length > 0 Then sb.Append("&")
            sb.Append(HttpUtility.UrlEncode(par.Key, _encoding))
            sb.Append("=")
            sb.Append(HttpUtility.UrlEncode(If(par.Value, ""), _encoding))
        Next
        Return sb.ToString()
    End Function

    '----------- TIMEOUT / REINTENTO -----------
    'Cuando pierde la cookie vuelve a la página de inicio de sesión. Se invalida la sesión para re-loguear y reintentar.
    Private Function Reintentar(html As String) As Boolean
        If EsServicioCaido(html) Then
            'ECOM está caído: se intenta un re-login para ver si vuelve
            InvalidarSesion()
            If Login() Then
                Return True
            Else
                'Sigue caído: se marca el estado para que quien llama lo sepa.
                _servicioCaido = True
                Return False
            End If
        End If
        InvalidarSesion()
        Return True
    End Function

    'Resultado estándar para "ECOM caído": la operación queda pendiente y se reintenta más tarde.
    Private Function ResultadoCaido() As ClsEcomResultado
        Return New ClsEcomResultado(False, "ECOM fuera de servicio. La operacion no se cargo y queda pendiente para reintentar.", True)
    End Function

    'True si el HTML corresponde a la página de aviso de indisponibilidad del servicio de ECOM.
    Public Shared Function EsServicioCaido(html As String) As Boolean
        If String.IsNullOrEmpty(html) Then Return False
        If Regex.IsMatch(html, "Aviso\s+de\s+Seguridad", RegexOptions.IgnoreCase) Then Return True
        If Regex.IsMatch(html, "Por\s+razones\s+vinculadas", RegexOptions.IgnoreCase) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Indica si la página recibida corresponde al formulario de inicio de sesión, lo que indica que hay que loguear nuevamente.
    ''' </summary>
    Private Shared Function EsPaginaLogin(html As String) As Boolean
        If String.IsNullOrEmpty(html) Then Return False
        If html.IndexOf("Ingreso al sistema", StringComparison.OrdinalIgnoreCase) >= 0 Then Return True
        If html.IndexOf("name=""Forma1""", StringComparison.OrdinalIgnoreCase) >= 0 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' True si la respuesta del Post indica que se perdió la sesión ("Se informa que..."):
    ''' la operación NO se registró y hay que re-loguear y volver a empezar.
    ''' </summary>
    Private Shared Function PerdioCookie(html As String) As Boolean
        'Si no llegó ninguna página de resultado, se perdió la sesion, y hay que re-iniciar y reintentar
        If String.IsNullOrWhiteSpace(html) Then Return True
        Return Regex.Replace(html, "\s+", " ").IndexOf("Se informa que", StringComparison.OrdinalIgnoreCase) >= 0
    End Function

    ''' <summary>
    ''' Indica si un texto parece exponer un mensaje de error de ECOM. Si es cierto, devuelve True.
    ''' </summary>
    Private Shared Function ContieneError(texto As String) As Boolean
        If String.IsNullOrWhiteSpace(texto) Then Return False
        Dim palabras = {"error", "no se pudo", "no pudo", "rechaz", "invalid", "inv&aacute;lid", "no corresponde",
                        "obligatorio", "no existe", "no encontrado", "sin cupo"}
        For Each p In palabras
            If texto.IndexOf(p, StringComparison.OrdinalIgnoreCase) >= 0 Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Saca el texto visible de la respuesta final del Post y elimina las etiquetas, para mostrarlo
    ''' como mensaje.
    ''' </summary>
    Private Shared Function ExtraerMensaje(html As String) As String
        If String.IsNullOrWhiteSpace(html) Then Return ""
        Dim doc = New HtmlDocument()
        doc.LoadHtml(html)
        Dim texto = If(doc.DocumentNode.InnerText, "")
        texto = HtmlEntity.DeEntitize(texto)
        texto = Regex.Replace(texto, "\s+", " ").Trim()
        'Se acota por las dudas, así no se genera un mensaje demasiado largo
        If texto.Length > 900 Then texto = texto.Substring(0, 900)
        Return texto
    End Function

    ''' <summary>
    ''' Extrae el value numérico de un input de la página. Se usa para leer el tipo de documento y la asociación del agente.
    ''' </summary>
    Private Shared Function GetInputValue(html As String, nombre As String) As String
        If String.IsNullOrEmpty(html) OrElse String.IsNullOrEmpty(nombre) Then Return ""
        'El orden de los atributos del input no es fijo, por eso se prueban dos combinaciones
        Dim m = Regex.Match(html, Regex.Escape(nombre) & "[^>]*?(?:value\s*=\s*[""']?)(\d+)", RegexOptions.IgnoreCase)
        If m.Success Then Return m.Groups(1).Value
        m = Regex.Match(html, "name\s*=\s*[""']" & Regex.Escape(nombre) & "[""'][^>]*?value\s*=\s*[""']?(\d+)", RegexOptions.IgnoreCase)
        If m.Success Then Return m.Groups(1).Value
        Return ""
    End Function


    '----------- CUPO DESDE TABLA CUPOS -----------
    'Lee la tabla de cupos (TablaCupos) del resumen de cuenta: una fila con la jurisdicción ("N - Nombre")
    'seguida de las filas de cupo haber, afectado y disponible. Devuelve el cupo de la jurisdicción
    'indicada, o el único si hay uno solo.
    Private Shared Function ExtraerCupoDeTablaCupos(html As String, dni As Integer, jurisdiccion As String) As ClsEcomCupo
        If String.IsNullOrWhiteSpace(html) Then Return Nothing

        Dim doc = New HtmlDocument()
        doc.LoadHtml(html)

        Dim tablaCupos = doc.DocumentNode.SelectSingleNode("//table[contains(@class,'TablaCupos')]")
        If tablaCupos Is Nothing Then Return Nothing

        Dim filas = tablaCupos.SelectNodes(".//tr")
        If filas Is Nothing Then Return Nothing
        Dim jurNorm As String = SoloDigitosSinCeros(jurisdiccion)

        Dim lista As New List(Of ClsEcomCupo)()
        Dim cupoActual As ClsEcomCupo = Nothing
        For Each Fila In filas
            Dim celdas = Fila.SelectNodes("./td")
            If celdas Is Nothing OrElse celdas.Count = 0 Then Continue For

            Dim j0 = Limpiar(celdas(0).InnerText)
            If celdas.Count = 1 Then
                'Fila de la jurisdicción
                Dim mJ = Regex.Match(j0, "^\s*(\d+)\s*-\s*(.*)$")
                cupoActual = New ClsEcomCupo(dni, 0D, 0D, 0D) With {.Origen = OPC_RESUMEN}
                If mJ.Success Then
                    cupoActual.Jurisdiccion = mJ.Groups(1).Value
                    cupoActual.JurisdiccionNombre = mJ.Groups(2).Value.Trim()
                Else
                    cupoActual.JurisdiccionNombre = j0
                End If
                lista.Add(cupoActual)
            ElseIf cupoActual IsNot Nothing AndAlso celdas.Count >= 2 Then
                Dim imp = ParsearImporte(Limpiar(celdas(1).InnerText))
                Dim pct = 0D
                If celdas.Count >= 3 Then pct = ParsearImporte(Limpiar(celdas(2).InnerText).Replace("%", ""))
                If j0.IndexOf("Cupo Haber", StringComparison.OrdinalIgnoreCase) >= 0 Then
                    'El cupo total
                    cupoActual.CupoTotal = imp
                ElseIf j0.IndexOf("afectado", StringComparison.OrdinalIgnoreCase) >= 0 Then
                    'Lo ya afectado
                    cupoActual.SubtotalUsado = imp
                ElseIf j0.IndexOf("Disponible", StringComparison.OrdinalIgnoreCase) >= 0 Then
                    'Lo disponible
                    cupoActual.CupoDisponible = imp
                    cupoActual.PorcentajeDisponible = pct
                End If
            End If
        Next

        If lista.Count = 0 Then Return Nothing
        Dim elegido = lista.Find(Function(c) SoloDigitosSinCeros(c.Jurisdiccion) = jurNorm)
        If elegido Is Nothing AndAlso lista.Count = 1 Then elegido = lista(0)
        If elegido Is Nothing Then Return Nothing
        If elegido.CupoTotal = 0D AndAlso elegido.CupoDisponible = 0D Then Return Nothing
        Return elegido

    End Function

    'Normaliza espacios y entidades de un texto extraído de las celdas
    Private Shared Function Limpiar(s As String) As String
        s = HtmlEntity.DeEntitize(If(s, ""))
        Return Regex.Replace(s, "\s+", " ").Trim()
    End Function


    '----------- CUPO DESDE P051_01 -----------
    'Normaliza el HTML que viene de P051_01: saca saltos de línea, colapsa espacios repetidos y convierte entidades HTML
    Private Shared Function NormalizarTexto(html As String) As String
        If String.IsNullOrEmpty(html) Then Return ""
        Dim s = HtmlEntity.DeEntitize(html).Replace(vbCr, " ")
        Return Regex.Replace(s, "\s+", " ")
    End Function

    'Convierte un texto de importe en decimal, considerando que viene en formato 1.234.567,89
    Private Shared Function ParsearImporte(s As String) As Decimal
        If String.IsNullOrWhiteSpace(s) Then Return 0D
        Dim v As Decimal
        'Se pasa a formato invariante: sin punto de miles y con punto decimal
        If Decimal.TryParse(s.Replace(".", "").Replace(",", "."), NumberStyles.Any, CultureInfo.InvariantCulture, v) Then
            Return v
        End If
        Return 0D
    End Function

    'Extrae el cupo disponible del HTML devuelto por P051_01 para la jurisdicción indicada
    Private Shared Function ExtraerCupo(html As String, jurisdiccion As String) As Decimal
        Dim norm = NormalizarTexto(html)
        Dim mJur = Regex.Match(norm, "Jurisdicci[óo]n\s*" & Regex.Escape(jurisdiccion) & "(?!\d)", RegexOptions.IgnoreCase)
        If Not mJur.Success Then Return 0D
        Dim bloque = norm.Substring(mJur.Index, Math.Min(9000, norm.Length - mJur.Index))
        Dim idx = bloque.IndexOf("Cupo disponible a", StringComparison.OrdinalIgnoreCase)
        If idx < 0 Then Return 0D
        Dim m = Regex.Match(bloque.Substring(idx, Math.Min(800, bloque.Length - idx)), "\d{1,3}(?:\.\d{3})*,\d{2}")
        Return If(m.Success, ParsearImporte(m.Value), 0D)
    End Function

    'Extrae el subtotal del mes indicado dentro del bloque de jurisdicción de P051_01
    Private Shared Function ExtraerSubtotalMes(html As String, jurisdiccion As String, mes As Integer, anio As Integer) As Decimal
        Dim norm = NormalizarTexto(html)
        Dim mJur = Regex.Match(norm, "Jurisdicci[óo]n\s*" & Regex.Escape(jurisdiccion) & "(?!\d)", RegexOptions.IgnoreCase)
        If Not mJur.Success Then Return 0D
        Dim bloque = norm.Substring(mJur.Index, Math.Min(20000, norm.Length - mJur.Index))
        'Se acota el bloque al siguiente "Jurisdicción N" para no mezclar con las demás jurisdicciones
        Dim otra = Regex.Match(bloque.Substring(1), "Jurisdicci[óo]n\s*\d+", RegexOptions.IgnoreCase)
        If otra.Success Then bloque = bloque.Substring(0, otra.Index + 1)
        Dim nombreMes = New DateTime(anio, mes, 1).ToString("MMMM", New CultureInfo("es-AR"))
        Dim etiqueta = "Sub Total de " & nombreMes & " del " & anio
        Dim sub_pos = bloque.IndexOf(etiqueta, StringComparison.OrdinalIgnoreCase)
        If sub_pos < 0 Then Return 0D
        Dim mm = Regex.Matches(bloque.Substring(sub_pos, Math.Min(800, bloque.Length - sub_pos)), "\d{1,3}(?:\.\d{3})*,\d{2}")
        Return If(mm.Count = 0, 0D, ParsearImporte(mm(mm.Count - 1).Value))
    End Function

End Class
