''' <summary>
''' Drives an embedded WebBrowser through a remote site's forms by filling fields inside the page's
''' "Contenido" frame. login and BajaOp each store their input in fields, attach a DocumentCompleted
''' handler, navigate, and pump messages until the browser reports Complete. Each handler first
''' injects an empty Salir script, then acts only when the loaded URL ends with its own page name.
''' Handlers stay attached after the call, so every later load in Web runs them, and after both
''' calls both are active on the same browser.
''' </summary>
Public Class ecom

    Private Usuario As String
    Private Clave As String

    Public WithEvents Web As New WebBrowser

    Public Sub login(ByVal Usuario As String, ByVal Clave As String)
        Me.Usuario = Usuario
        Me.Clave = Clave
        Web.ScriptErrorsSuppressed = True
        ' Removing before adding keeps exactly one subscription across repeated calls; otherwise
        ' each call would add another handler and the form would be filled and clicked once per
        ' handler.
        RemoveHandler Web.DocumentCompleted, AddressOf login_DocumentCompleted
        AddHandler Web.DocumentCompleted, AddressOf login_DocumentCompleted
        Web.Navigate("https://www.ecomchaco.com.ar/Mutuales/Mutuales.htm")
        ' DoEvents keeps the message loop running so the browser can load and raise
        ' DocumentCompleted while the caller waits. The loop ends at the first Complete state,
        ' which may come before the page loaded by the login click.
        While Web.ReadyState <> WebBrowserReadyState.Complete
            Application.DoEvents()
        End While
    End Sub


    Private Sub login_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs)
        ' Se elimina el cartel de Alerta
        InjectAlertBlocker()
        Dim htmlWindow As HtmlWindow = Web.Document.Window
        ' DocumentCompleted also fires for frames, so the URL ending selects the Login.asp load;
        ' the fields are then looked up in the Contenido frame of the top document.
        If e.Url.ToString().EndsWith("Login.asp") Then
            htmlWindow.Frames("Contenido").Document.GetElementById("txtOpe").SetAttribute("Value", Usuario)
            htmlWindow.Frames("Contenido").Document.GetElementById("txtClave").SetAttribute("Value", Clave)
            htmlWindow.Frames("Contenido").Document.GetElementById("btnEnviar1").InvokeMember("Click")
        End If
    End Sub

    ''' <summary>
    ''' Bloquea el cartel que sale cuando se realiza una Baja
    ''' </summary>
    Private Sub InjectAlertBlocker()
        ' Defines an empty global Salir so page script calling it does nothing. The page must have
        ' a head element, because index 0 is taken without a check.
        Dim doc = Web.Document
        Dim head As HtmlElement = doc.GetElementsByTagName("head")(0)
        Dim script As HtmlElement = doc.CreateElement("script")
        Dim funcion As String = "function Salir()  { };"
        script.SetAttribute("text", funcion)
        head.AppendChild(script)
    End Sub

    ''' <summary>
    ''' These hold BajaOp's arguments until baja_DocumentCompleted fills the form after navigation,
    ''' since the fill happens in a later event.
    ''' </summary>
    Private dni As Integer
    Private jurisdiccion As Integer
    Private tipodoc As Integer
    Private OpBaja As String
    Public Sub BajaOp(ByVal Dni As Integer, ByVal TipoDoc As Integer, Juris As Integer, BajaOperacion As String)
        Me.dni = Dni
        Me.tipodoc = TipoDoc
        Me.jurisdiccion = Juris
        Me.OpBaja = BajaOperacion
        Web.ScriptErrorsSuppressed = True
        ' Same single-subscription reason as in login.
        RemoveHandler Web.DocumentCompleted, AddressOf baja_DocumentCompleted
        AddHandler Web.DocumentCompleted, AddressOf baja_DocumentCompleted
        Web.Navigate("https://www.ecomchaco.com.ar/Mutuales/P009_02.asp")
        While Web.ReadyState <> WebBrowserReadyState.Complete
            Application.DoEvents()
        End While
    End Sub

    ''' <summary>
    ''' Completa y envía el formulario de baja en la página del banco.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub baja_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs)
        '' Se elimina el cartel de Alerta
        InjectAlertBlocker()
        Dim htmlWindow As HtmlWindow = Web.Document.Window
        If e.Url.ToString().EndsWith("P009_02.asp") Then
            ' The Integer fields are passed as the attribute value, so they are written as their
            ' text form.
            htmlWindow.Frames("Contenido").Document.GetElementById("Param01").SetAttribute("Value", dni)   'DNI
            htmlWindow.Frames("Contenido").Document.GetElementById("Param02").SetAttribute("Value", tipodoc)       'tipo de documento (DNI = 1, libreta civica = 2, libreta de enrolamiento : 3, pasaporte: 4)
            htmlWindow.Frames("Contenido").Document.GetElementById("Param03").SetAttribute("Value", jurisdiccion)      'jurisdicción
            htmlWindow.Frames("Contenido").Document.GetElementById("Param10").SetAttribute("Value", 92)   'razón de la renuncia
            htmlWindow.Frames("Contenido").Document.GetElementById("cOpc").SetAttribute("Value", "P009")  'opcion de la baja
            htmlWindow.Frames("Contenido").Document.GetElementById("Baja").InvokeMember("Click")
        End If
    End Sub
End Class
