Imports System.Net
Imports System.Text
Imports HtmlAgilityPack

''' <summary>
''' Reproduce el flujo del navegador para dar de alta y baja operaciones en ECOM manteniendo
''' la sesión (cookies) entre los pasos de toda operación. Controla si ECOM está caído.
''' </summary>
Partial Public Class ClsEcomWeb
    Private ReadOnly _cookies As New CookieContainer()
    Private ReadOnly _baseUrl As String
    Private ReadOnly _usuario As String
    Private ReadOnly _clave As String
    Private ReadOnly _asociacion As String
    Private _logueado As Boolean
    Private _servicioCaido As Boolean
    Public Property TimeoutMs As Integer = 60000  'timeout alto; el servidor de ECOM es muy lento
    Private Shared ReadOnly _encoding As Encoding = Encoding.GetEncoding(1252) 'acentos

    Public ReadOnly Property ServicioCaido As Boolean
        Get
            Return _servicioCaido
        End Get
    End Property

    Public ReadOnly Property Logueado As Boolean
        Get
            Return _logueado
        End Get
    End Property

    Public Sub New(baseUrl As String, usuario As String, clave As String, asociacion As String)
        _baseUrl = (If(baseUrl, "")).TrimEnd("/"c)
        _usuario = If(usuario, "")
        _clave = If(clave, "")
        _asociacion = If(asociacion, "")
        _logueado = False
        _servicioCaido = False
        'Habilita TLS 1.0, 1.1 y 1.2 para evitar problemas con el protocolo del servidor de ECOM.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
    End Sub

    ''' <summary>
    ''' Realiza el inicio de sesión contra ECOM
    ''' </summary>
    Public Function Login() As Boolean
        Try
            Dim html = Get_(Ruta("login.asp"))

            Dim doc = New HtmlDocument()
            doc.LoadHtml(html)
            Dim form = doc.DocumentNode.SelectSingleNode("//form[@name='Forma1']")
            If form Is Nothing Then
                _logueado = False
                If EsServicioCaido(html) Then _servicioCaido = True
                Return False
            End If

            Dim accion As String = form.GetAttributeValue("action", "InicioSesion.asp")
            If Not accion.StartsWith("/") Then accion = Ruta(accion)

            Dim dic = New Dictionary(Of String, String)
            dic("txtOpe") = _usuario
            dic("txtClave") = _clave
            dic("btnEnviar1") = "Aceptar"

            'Se completan los hidden de la forma (algún token) tal cual vengan, por las dudas.
            Dim campos = form.SelectNodes(".//input[@type='hidden']")
            If campos IsNot Nothing Then
                For Each h In campos
                    Dim n As String = h.GetAttributeValue("name", "")
                    If n <> "" AndAlso Not dic.ContainsKey(n) Then dic(n) = h.GetAttributeValue("value", "")
                Next
            End If

            Dim resp = Post(accion, dic, Ruta("login.asp"))

            _logueado = Not EsPaginaLogin(resp) AndAlso resp <> ""
            'ECOM volvió a responder: deja de estar caído.
            If _logueado Then _servicioCaido = False
            Return _logueado
        Catch ex As Exception
            _logueado = False
            'Un timeout o una falla de red es ECOM que no responde, no un error de usuario o clave.
            If TypeOf ex Is WebException Then _servicioCaido = True
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asegura tener una sesión activa: si todavía no está logueado, intenta hacerlo.
    ''' </summary>
    Public Sub AsegurarLogin()
        If Not _logueado Then
            If Not Login() Then
                'Se espera un momento y se reintenta una vez
                System.Threading.Thread.Sleep(2000)
                If Not Login() Then
                    Throw New Exception(If(_servicioCaido, "ECOM no responde. Intente mas tarde.", "No se pudo iniciar sesion en ECOM. Verifique el usuario y la clave configurados."))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Marca la sesión como vencida para forzar un nuevo login la próxima vez que se requiera.
    ''' </summary>
    Public Sub InvalidarSesion()
        _logueado = False
    End Sub

End Class
