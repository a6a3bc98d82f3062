' STAND-IN FOR THE ECOM PORTAL, for development and tests only: it is not the real portal.
' A small HTTP server on 127.0.0.1 that does the portal's work for the pages the module's
' ClsEcomWeb uses under /Mutuales/: login with a session cookie, agent lookup, alta of
' operations (P008), their baja (P009) and the quota figures (P010_01 and P051_01), answering
' in Windows-1252. Agents come from a data file; operations live in memory.
' Switches, by GET /control?...: caido=1|0 answers every page with the outage notice;
' expirar_en=N drops the sessions after N more pages; tabla_cupos=0|1 leaves TablaCupos out of
' P010_01. GET /control/operaciones lists the recorded operations, one per line.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web

Public Class Portal

    Private Class Agente
        Public Dni As Integer
        Public TipoDoc As Integer
        Public Jurisdiccion As Integer
        Public NombreJurisdiccion As String
        Public Nombre As String
        Public Sueldo As Decimal
    End Class

    Private Class Operacion
        Public Secuencia As Integer
        Public Campos As Dictionary(Of String, String)
        Public Dni As Integer
        Public Jurisdiccion As Integer
        Public Vencimiento As Date
        Public Cuota As Decimal
        Public Cuotas As Integer
    End Class

    Private Shared ReadOnly Ansi As Encoding = Encoding.GetEncoding(1252)
    Private Shared ReadOnly AR As New CultureInfo("es-AR")
    Private Const COOKIE As String = "ASPSESSIONIDECOM"

    Private ReadOnly _Usuario, _Clave, _Asociacion As String
    Private ReadOnly _Agentes As New List(Of Agente)
    Private ReadOnly _Operaciones As New List(Of Operacion)
    Private ReadOnly _Sesiones As New HashSet(Of String)
    Private ReadOnly _Listener As New HttpListener
    Private _Secuencia As Integer = 48604390
    Private _Caido As Boolean
    Private _TablaCupos As Boolean = True
    Private _ExpirarEn As Integer = -1

    Public ReadOnly Property Url As String

    Public Sub New(puerto As Integer, usuario As String, clave As String, asociacion As String, archivoAgentes As String)
        _Usuario = usuario : _Clave = clave : _Asociacion = asociacion
        For Each linea In File.ReadAllLines(archivoAgentes, Encoding.UTF8)
            If linea.Trim = "" OrElse linea.StartsWith("#") Then Continue For
            Dim c = linea.Split(";"c)
            _Agentes.Add(New Agente With {.Dni = CInt(c(0)), .TipoDoc = CInt(c(1)), .Jurisdiccion = CInt(c(2)),
                                          .NombreJurisdiccion = c(3), .Nombre = c(4), .Sueldo = Decimal.Parse(c(5), AR)})
        Next
        Url = "http://127.0.0.1:" & puerto
        _Listener.Prefixes.Add(Url & "/")
    End Sub

    ''' <summary>Empieza a atender en un hilo propio.</summary>
    Public Sub Iniciar()
        _Listener.Start()
        Dim hilo As New Threading.Thread(AddressOf Atender) With {.IsBackground = True}
        hilo.Start()
    End Sub

    Public Sub Detener()
        _Listener.Close()
    End Sub

    Private Sub Atender()
        While _Listener.IsListening
            Dim ctx As HttpListenerContext
            Try
                ctx = _Listener.GetContext()
            Catch ex As Exception
                Exit While
            End Try
            Try
                Responder(ctx)
            Catch ex As Exception
                Console.Error.WriteLine(ex.ToString)
                Try
                    ctx.Response.StatusCode = 500
                    ctx.Response.Close()
                Catch
                End Try
            End Try
        End While
    End Sub

    Private Sub Responder(ctx As HttpListenerContext)
        Dim ruta = ctx.Request.Url.AbsolutePath
        Dim form = LeerFormulario(ctx.Request)
        If ruta.StartsWith("/control") Then
            Escribir(ctx, Control(ruta, form))
            Exit Sub
        End If
        If _Caido Then
            Escribir(ctx, Pagina("<h2>Ingreso al sistema</h2><h3>Aviso de Seguridad</h3><p>Por razones vinculadas a tareas de mantenimiento, el sistema no se encuentra disponible. Intente mas tarde.</p>"))
            Exit Sub
        End If

        Dim nombrePagina = ruta.Substring(ruta.LastIndexOf("/"c) + 1).ToLowerInvariant()
        If nombrePagina = "login.asp" Then
            Escribir(ctx, PaginaLogin(""))
        ElseIf nombrePagina = "iniciosesion.asp" Then
            If form("txtOpe") = _Usuario AndAlso form("txtClave") = _Clave Then
                Dim token = Guid.NewGuid.ToString("N")
                _Sesiones.Add(token)
                ctx.Response.AppendHeader("Set-Cookie", COOKIE & "=" & token & "; path=/")
                Escribir(ctx, Pagina("<h2>Mutuales - Menu principal</h2><p>Operador: " & Html(_Usuario) & "</p>"))
            Else
                Escribir(ctx, PaginaLogin("<p>Usuario o clave incorrectos.</p>"))
            End If
        ElseIf Not SesionValida(ctx.Request) Then
            Escribir(ctx, PaginaLogin("<p>Se informa que su sesion ha caducado. Ingrese nuevamente.</p>"))
        Else
            Escribir(ctx, PaginaDeSesion(nombrePagina, form))
        End If
    End Sub

    Private Function SesionValida(req As HttpListenerRequest) As Boolean
        Dim c = req.Cookies(COOKIE)
        If c Is Nothing OrElse Not _Sesiones.Contains(c.Value) Then Return False
        If _ExpirarEn = 0 Then
            _Sesiones.Clear()
            _ExpirarEn = -1
            Return False
        End If
        If _ExpirarEn > 0 Then _ExpirarEn -= 1
        Return True
    End Function

    Private Function PaginaDeSesion(nombrePagina As String, f As Dictionary(Of String, String)) As String
        Select Case nombrePagina
            Case "buscaragente.asp"
                Dim ag = _Agentes.Find(Function(a) a.Dni = Num(f("Param01")))
                If ag Is Nothing Then Return Pagina("<p>El agente " & Html(f("Param01")) & " no existe en el padron.</p>")
                Return Pagina("<h3>" & Html(ag.Nombre) & "</h3><form name=""Form1"" method=""post"" action=""P008_01.asp"">" &
                              Oculto("Param01", ag.Dni) & Oculto("Param02", ag.TipoDoc) & Oculto("Param10", _Asociacion) & Oculto("cOpc", f("R1")) & "</form>")
            Case "p008_01.asp"
                Dim ags = AgentesDe(f)
                If ags.Count = 0 Then Return Pagina("<p>El agente " & Html(f("Param01")) & " no existe en el padron.</p>")
                Dim sb As New StringBuilder("<h3>" & Html(ags(0).Nombre) & " - Documento " & ags(0).Dni & "</h3><form name=""Form1"" method=""post"" action=""P008_02.asp"">")
                For Each ag In ags
                    sb.Append("<p>Jurisdicci&oacute;n " & ag.Jurisdiccion & " - " & Html(ag.NombreJurisdiccion) & "</p>")
                Next
                sb.Append("</form><table class=""TablaOperaciones""><tr><th>Secuencia</th><th>Proveedor</th><th>Comprobante</th><th>Vencimiento</th><th>Cuota</th><th>Cuotas</th><th>Descripci&oacute;n</th></tr>")
                For Each op In _Operaciones.FindAll(Function(o) o.Dni = ags(0).Dni)
                    sb.Append(Fila(op.Secuencia, op.Campos("txtProveedor"), op.Campos("txtComprobante"), op.Vencimiento.ToString("dd/MM/yyyy"), Importe(op.Cuota), op.Cuotas, op.Campos("txtDescripcion")))
                Next
                Return Pagina(sb.Append("</table>").ToString)
            Case "p008_02.asp"
                Return Pagina("<form name=""Form1"" method=""post"" action=""P008_03.asp"">" & Oculto("txtNDoc", f("Param01")) & Oculto("txtTDoc", f("Param02")) &
                              Oculto("txtnJuri", f("Param03")) & Oculto("txtnAso", f("Param04")) &
                              String.Join("", {"txtConceptos", "txtProveedor", "txtComprobante", "txtDia", "txtMes", "txtAnio", "txtImpCuota", "txtDecimal", "txtCantCuotas", "txtDescripcion"}.Select(Function(n) "<input type=""text"" name=""" & n & """>")) &
                              "<input type=""submit"" name=""B1"" value=""Grabar""></form>")
            Case "p008_03.asp"
                Return Pagina("<p>" & Html(Grabar(f)) & "</p>")
            Case "p009_02.asp"
                Dim sb As New StringBuilder("<form name=""Formulario"" method=""post"" action=""P009_03.asp""><table class=""TablaResultados"">" &
                                            "<tr><th></th><th>Secuencia</th><th>Proveedor</th><th>Comprobante</th><th>Concepto</th><th>Vencimiento</th><th>Cuota</th><th>Cuotas</th><th>Total</th><th>Descripci&oacute;n</th><th>Jurisdicci&oacute;n</th><th>Estado</th></tr>")
                For Each op In _Operaciones.FindAll(Function(o) o.Dni = Num(f("Param01")) AndAlso o.Jurisdiccion = Num(f("Param03")))
                    sb.Append("<tr><td><input type=""checkbox"" name=""C" & op.Secuencia & """></td>" &
                              Fila(op.Secuencia, op.Campos("txtProveedor"), op.Campos("txtComprobante"), op.Campos("txtConceptos"), op.Vencimiento.ToString("dd/MM/yyyy"),
                                   Importe(op.Cuota), op.Cuotas, Importe(op.Cuota * op.Cuotas), op.Campos("txtDescripcion"), op.Jurisdiccion, "VIGENTE").Substring(4))
                Next
                Return Pagina(sb.Append("</table><input type=""submit"" name=""Baja"" value=""Dar de baja""></form>").ToString)
            Case "p009_03.asp"
                Dim marcadas = _Operaciones.FindAll(Function(o) o.Dni = Num(f("txtNDoc")) AndAlso f.ContainsKey("C" & o.Secuencia))
                If marcadas.Count = 0 Then Return Pagina("<p>Error: no se marco ninguna operacion para dar de baja.</p>")
                _Operaciones.RemoveAll(Function(o) marcadas.Contains(o))
                Return Pagina("<p>Se dio de baja la operacion " & String.Join(", ", marcadas.Select(Function(o) o.Secuencia)) & ".</p>")
            Case "p010_01.asp"
                Dim sb As New StringBuilder("<h3>Resumen de cuenta del agente " & Html(f("Param01")) & "</h3>")
                If _TablaCupos Then
                    sb.Append("<table class=""TablaCupos"">")
                    For Each ag In AgentesDe(f)
                        Dim haber = ag.Sueldo * 0.5D, usado = Afectado(ag), disponible = haber - usado
                        sb.Append("<tr><td colspan=""3"">" & ag.Jurisdiccion & " - " & Html(ag.NombreJurisdiccion) & "</td></tr>")
                        sb.Append("<tr><td>Cupo Haber 50%</td><td>" & Importe(haber) & "</td></tr><tr><td>Cupo afectado</td><td>" & Importe(usado) & "</td></tr>")
                        sb.Append("<tr><td>Cupo Disponible</td><td>" & Importe(disponible) & "</td><td>" & Importe(If(haber = 0, 0, disponible * 100D / haber)) & "%</td></tr>")
                    Next
                    sb.Append("</table>")
                End If
                Return Pagina(sb.ToString)
            Case "p051_01.asp"
                Dim sb As New StringBuilder
                For Each ag In AgentesDe(f)
                    Dim mes = New Date(Date.Today.Year, Date.Today.Month, 1)
                    Dim subtotal = _Operaciones.Where(Function(o) o.Dni = ag.Dni AndAlso o.Jurisdiccion = ag.Jurisdiccion AndAlso CuotaEnMes(o, mes)).Sum(Function(o) o.Cuota)
                    sb.Append("<p>Jurisdicci&oacute;n " & ag.Jurisdiccion & " - " & Html(ag.NombreJurisdiccion) & "</p><p>Cupo disponible a la fecha: " & Importe(ag.Sueldo * 0.5D) & "</p>" &
                              "<p>Sub Total de " & mes.ToString("MMMM", AR) & " del " & mes.Year & ": " & Importe(subtotal) & "</p>")
                Next
                Return Pagina(sb.ToString)
        End Select
        Return Pagina("<p>Pagina inexistente.</p>")
    End Function

    ''' <summary>P008_03: graba la operacion si la asociacion, el agente, el comprobante y el cupo lo permiten.</summary>
    Private Function Grabar(f As Dictionary(Of String, String)) As String
        If f("txtnAso") <> _Asociacion Then Return "Error: la asociacion " & f("txtnAso") & " no corresponde al operador."
        Dim ag = _Agentes.Find(Function(a) a.Dni = Num(f("txtNDoc")) AndAlso a.TipoDoc = Num(f("txtTDoc")) AndAlso a.Jurisdiccion = Num(f("txtnJuri")))
        If ag Is Nothing Then Return "Error: el agente " & f("txtNDoc") & " no existe en la jurisdiccion " & f("txtnJuri") & "."
        Dim vto As Date
        If Not Date.TryParseExact(f("txtDia").PadLeft(2, "0"c) & f("txtMes").PadLeft(2, "0"c) & f("txtAnio"), "ddMMyyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, vto) Then
            Return "Error: la fecha de vencimiento es invalida."
        End If
        Dim cuotas = Num(f("txtCantCuotas"))
        Dim cuota = Num(f("txtImpCuota")) + Num(f("txtDecimal")) / 100D
        If cuotas < 1 OrElse cuota <= 0 Then Return "Error: el importe y la cantidad de cuotas son obligatorios."
        If _Operaciones.Exists(Function(o) o.Dni = ag.Dni AndAlso o.Campos("txtProveedor") = f("txtProveedor") AndAlso o.Campos("txtComprobante") = f("txtComprobante")) Then
            Return "Error: el comprobante " & f("txtComprobante") & " ya fue registrado para el agente."
        End If
        Dim disponible = ag.Sueldo * 0.5D - Afectado(ag)
        If cuota > disponible Then Return "Error: sin cupo disponible para la cuota de " & Importe(cuota) & " (disponible " & Importe(disponible) & ")."
        _Secuencia += 1
        _Operaciones.Add(New Operacion With {.Secuencia = _Secuencia, .Campos = f, .Dni = ag.Dni, .Jurisdiccion = ag.Jurisdiccion, .Vencimiento = vto, .Cuota = cuota, .Cuotas = cuotas})
        Return "La operacion fue grabada con el numero de secuencia " & _Secuencia & "."
    End Function

    ''' <summary>Las jurisdicciones del agente con el documento (Param01) y el tipo de documento (Param02) pedidos.</summary>
    Private Function AgentesDe(f As Dictionary(Of String, String)) As List(Of Agente)
        Return _Agentes.FindAll(Function(a) a.Dni = Num(f("Param01")) AndAlso a.TipoDoc = Num(f("Param02")))
    End Function

    Private Function Afectado(ag As Agente) As Decimal
        Return _Operaciones.Where(Function(o) o.Dni = ag.Dni AndAlso o.Jurisdiccion = ag.Jurisdiccion).Sum(Function(o) o.Cuota)
    End Function

    Private Shared Function CuotaEnMes(o As Operacion, mes As Date) As Boolean
        Dim primera = New Date(o.Vencimiento.Year, o.Vencimiento.Month, 1)
        Return mes >= primera AndAlso mes < primera.AddMonths(o.Cuotas)
    End Function

    Private Function Control(ruta As String, f As Dictionary(Of String, String)) As String
        If ruta.EndsWith("/operaciones") Then
            Return String.Join(vbLf, _Operaciones.Select(Function(o) o.Secuencia & ";" & String.Join(";", o.Campos.Select(Function(kv) kv.Key & "=" & kv.Value))))
        End If
        If f.ContainsKey("caido") Then _Caido = f("caido") = "1"
        If f.ContainsKey("tabla_cupos") Then _TablaCupos = f("tabla_cupos") = "1"
        If f.ContainsKey("expirar_en") Then _ExpirarEn = CInt(f("expirar_en"))
        Return "caido=" & If(_Caido, 1, 0) & " tabla_cupos=" & If(_TablaCupos, 1, 0) & " expirar_en=" & _ExpirarEn
    End Function

    Private Function PaginaLogin(aviso As String) As String
        Return Pagina("<h2>Ingreso al sistema</h2>" & aviso & "<form name=""Forma1"" method=""post"" action=""InicioSesion.asp"">" &
                      "Operador <input type=""text"" name=""txtOpe"" id=""txtOpe""> Clave <input type=""password"" name=""txtClave"" id=""txtClave"">" &
                      "<input type=""submit"" name=""btnEnviar1"" id=""btnEnviar1"" value=""Aceptar""></form>")
    End Function

    Private Shared Function LeerFormulario(req As HttpListenerRequest) As Dictionary(Of String, String)
        Dim texto = req.Url.Query.TrimStart("?"c)
        If req.HasEntityBody Then
            Using sr As New StreamReader(req.InputStream, Encoding.ASCII)
                texto &= "&" & sr.ReadToEnd()
            End Using
        End If
        Dim nv = HttpUtility.ParseQueryString(texto, Ansi)
        Dim R As New Dictionary(Of String, String)
        For Each k As String In nv.AllKeys
            If k IsNot Nothing Then R(k) = nv(k)
        Next
        Return R
    End Function

    Private Shared Sub Escribir(ctx As HttpListenerContext, html As String)
        Dim bytes = Ansi.GetBytes(html)
        ctx.Response.ContentType = "text/html; charset=windows-1252"
        ctx.Response.ContentLength64 = bytes.Length
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        ctx.Response.Close()
    End Sub

    Private Shared Function Pagina(cuerpo As String) As String
        Return "<html><body>" & cuerpo & "</body></html>"
    End Function

    Private Shared Function Fila(ParamArray celdas() As Object) As String
        Return "<tr>" & String.Join("", celdas.Select(Function(c) "<td>" & Html(CStr(c)) & "</td>")) & "</tr>"
    End Function

    Private Shared Function Oculto(nombre As String, valor As Object) As String
        Return "<input type=""hidden"" name=""" & nombre & """ value=""" & Html(CStr(valor)) & """>"
    End Function

    Private Shared Function Html(s As String) As String
        Return HttpUtility.HtmlEncode(If(s, ""))
    End Function

    Private Shared Function Importe(d As Decimal) As String
        Return d.ToString("#,##0.00", AR)
    End Function

    Private Shared Function Num(s As String) As Integer
        Dim n As Integer
        Integer.TryParse(s, n)
        Return n
    End Function

End Class
