' Drives an embedded WebBrowser against a remote portal to log in and to submit a removal form,
' filling fields inside the page's "Contenido" frame. Each public method stores its inputs in
' fields, attaches its DocumentCompleted handler, navigates, and pumps messages until the browser
' reports Complete. The handlers then read those fields. Both handlers can stay attached at once,
' and each acts only when the loaded URL ends with its own page name.
Imports HtmlAgilityPack
Imports System.Windows.Forms
Imports System.Web

Public Class ecom
    Private Usuario As String
    Private Clave As String
    Private dni As Integer
    Private jurisdiccion As Integer
    Private tipodoc As Integer
    Private OpBaja As String
    Public WithEvents Web As New WebBrowser

    Public Sub login(ByVal Usuario As String, ByVal Clave As String)
        Me.Usuario = Usuario
        Me.Clave = Clave
        Web.ScriptErrorsSuppressed = True
        ' The handler is attached once however many times this is called. Each handler checks the
        ' URL and acts only on its own page.
        RemoveHandler Web.DocumentCompleted, AddressOf login_DocumentCompleted
        AddHandler Web.DocumentCompleted, AddressOf login_DocumentCompleted
        Web.Navigate("https://www.ecomchaco.com.ar/Mutuales/Mutuales.htm")
        ' The loop keeps the UI thread processing events so the browser can load the page and
        ' raise DocumentCompleted.
        While Web.ReadyState <> WebBrowserReadyState.Complete
            Application.DoEvents()
        End While
    End Sub

    Private Sub login_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs)
        ' Runs on every completed document, before any field is touched.
        InjectAlertBlocker()
        Dim win As HtmlWindow = Web.Document.Window
        If e.Url.ToString.EndsWith("Login.asp") Then
            ' These element ids must exist in the Contenido frame; values are written through the
            ' Value attribute and the submit button is clicked in code.
            win.Frames("Contenido").Document.GetElementById("txtOpe").SetAttribute("Value", Usuario)
            win.Frames("Contenido").Document.GetElementById("txtClave").SetAttribute("Value", Clave)
            win.Frames("Contenido").Document.GetElementById("btnEnviar1").InvokeMember("Click")
        End If
    End Sub

    ''' <summary>
    ''' Adds a script to the page head that defines Salir as an empty function, so page script that
    ''' calls Salir does nothing.
    ''' </summary>
    Private Sub InjectAlertBlocker()
        Dim Referencia As HtmlElement
        Dim Script As HtmlElement
        With Web.Document
            Referencia = .GetElementsByTagName("head")(0)
            Script = .CreateElement("script")
            Script.SetAttribute("text", "function Salir()  { };")
            Referencia.AppendChild(Script)
        End With
    End Sub

    ''' <summary>
    ''' Stores the form values for baja_DocumentCompleted, then loads the form page and waits in the
    ''' same way as login.
    ''' </summary>
    Public Sub BajaOp(ByVal Dni As Integer, ByVal TipoDoc As Integer, ByVal Juris As Integer, ByVal BajaOperacion As String)
        Me.dni = Dni
        Me.tipodoc = TipoDoc
        Me.jurisdiccion = Juris
        Me.OpBaja = BajaOperacion
        Web.ScriptErrorsSuppressed = True
        RemoveHandler Web.DocumentCompleted, AddressOf baja_DocumentCompleted
        AddHandler Web.DocumentCompleted, AddressOf baja_DocumentCompleted
        Web.Navigate("https://www.ecomchaco.com.ar/Mutuales/P009_02.asp")
        While Web.ReadyState <> WebBrowserReadyState.Complete
            Application.DoEvents()
        End While
    End Sub

    Private Sub baja_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs)
        InjectAlertBlocker()
        Dim win As HtmlWindow = Web.Document.Window
        If e.Url.ToString.EndsWith("P009_02.asp") Then
            ' The integer fields are passed to SetAttribute, which takes strings, and are
            ' converted implicitly.
            win.Frames("Contenido").Document.GetElementById("Param01").SetAttribute("Value", Me.dni)
            win.Frames("Contenido").Document.GetElementById("Param02").SetAttribute("Value", Me.tipodoc)
            win.Frames("Contenido").Document.GetElementById("Param03").SetAttribute("Value", Me.jurisdiccion)
            ' Param10 and cOpc get fixed values rather than values from the arguments.
            win.Frames("Contenido").Document.GetElementById("Param10").SetAttribute("Value", "92")
            win.Frames("Contenido").Document.GetElementById("cOpc").SetAttribute("Value", "P009")
            win.Frames("Contenido").Document.GetElementById("Baja").InvokeMember("Click")
        End If
    End Sub

End Class
