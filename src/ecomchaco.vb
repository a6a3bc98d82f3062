' Logs into a remote site with a hidden WebBrowser and reads a person's quota figures (haber,
' afectado, disponible) from the quota page's text. getCupo stores credentials, document and
' jurisdiction, navigates, and pumps messages until the handler has read the quota page. The
' DocumentCompleted handler moves through a chain of pages: it submits the login form, then
' submits option P010 with the document number from main.asp, then parses P010_01.asp line by
' line. The regexes are built from the current culture's currency group and decimal separators, so
' amounts are read correctly only when the site formats them the same way.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports modEntities

Public Class ecomchaco
    Private Property documento As Integer
    Private Property usuario As String
    Private Property clave As String
    Private Property Jurisdiccion As jurisdicciones
    Public Property cupo_haber As Decimal
    Public Property cupo_afectado As Decimal
    Public Property cupo_disponible As Decimal

    Public Property html As String
    Public Property htmlInterpretado As String
    Private _cupoLeido As Boolean
    Public ReadOnly Property disponible_Al50 As Decimal
        Get
            ' Scales haber by 50/60 and subtracts afectado; for example, haber 60000 and afectado
            ' 10000 give 50000 - 10000 = 40000.
            Return cupo_haber * 50 / 60 - cupo_afectado
        End Get
    End Property

    Private _fechahoy As DateTime = Nothing
    Public Property FechaHoy() As DateTime
        Get
            ' A DateTime compared with Nothing means MinValue; the first read then caches Now, so
            ' later reads return the same instant until a new value is set.
            If _fechahoy = Nothing Then
                _fechahoy = Now
            End If
            Return _fechahoy
        End Get
        Set(ByVal value As DateTime)
            _fechahoy = value
        End Set
    End Property

    Public Sub getCupo(ByVal Usuario As String, ByVal Clave As String, ByVal Documento As Integer, ByVal Jurisdiccion As Integer, Fecha As Date)
        ' FechaHoy sets the year that prefixes the haber amount in the regex.
        Me.FechaHoy = Fecha
        getCupo(Usuario, Clave, Documento, Jurisdiccion)
    End Sub

    Public Sub getCupo(ByVal Usuario As String, ByVal Clave As String, ByVal Documento As Integer, ByVal Jurisdiccion As Integer)
        Me.usuario = Usuario
        Me.clave = Clave
        Me.documento = Documento
        Me.Jurisdiccion = New jurisdicciones
        ' Find returns Nothing when no id matches; the handler later reads vDescripComp from this
        ' object.
        Me.Jurisdiccion = Me.Jurisdiccion.lstJurisdicciones.Find(Function(x) x.id = Jurisdiccion)
        Web.ScriptErrorsSuppressed = True
        ' Reset so the wait loop does not end early because of a flag left from an earlier call.
        _cupoLeido = False
        Web.Navigate("https://www.ecomchaco.com.ar/Mutuales/Mutuales.htm")
        ' Waits for the quota page (P010_01.asp), not just the first page, to be read.
        While Web.ReadyState <> WebBrowserReadyState.Complete OrElse Not _cupoLeido
            Application.DoEvents()
        End While
    End Sub


    Private WithEvents Web As New WebBrowser
    Private Sub web_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles Web.DocumentCompleted
        ' Se elimina el cartel de Alerta
        InjectAlertBlocker()
        Dim htmlWindow As HtmlWindow = Web.Document.Window
        ' The three URL checks are independent and cover the page chain: Login.asp gets the
        ' credentials, main.asp gets the P010 request, and P010_01.asp is parsed.
        If e.Url.ToString().EndsWith("Login.asp") Then
            htmlWindow.Frames("Contenido").Document.GetElementById("txtOpe").SetAttribute("Value", usuario)
            htmlWindow.Frames("Contenido").Document.GetElementById("txtClave").SetAttribute("Value", clave)
            htmlWindow.Frames("Contenido").Document.GetElementById("btnEnviar1").InvokeMember("Click")
        End If

        If e.Url.ToString().EndsWith("main.asp") Then
            htmlWindow.Frames("Contenido").Document.GetElementById("Param01").SetAttribute("value", documento)
            htmlWindow.Frames("Contenido").Document.GetElementById("R1").SetAttribute("value", "P010")
            htmlWindow.Frames("Contenido").Document.GetElementById("Form1").InvokeMember("submit")
        End If

        If e.Url.ToString().EndsWith("P010_01.asp") Then
            ' Set before parsing, so the wait loop in getCupo ends even if no amount is found or
            ' the handler exits early.
            _cupoLeido = True
            Me.html = htmlWindow.Frames("Contenido").Document.All(0).InnerHtml
            Me.htmlInterpretado = htmlWindow.Frames("Contenido").Document.All(0).InnerText

            If htmlInterpretado.Length > 0 Then

                Dim EsJurisdiccionCorrecta As Boolean
                ' Once a line contains the jurisdiction description, the flag is never cleared, so
                ' that line and every later line are parsed.
                For Each _html As String In htmlInterpretado.Split(vbCrLf)
                    If _html.ToLower().Contains(Jurisdiccion.vDescripComp.ToLower()) Then
                        EsJurisdiccionCorrecta = True
                    End If
                    If EsJurisdiccionCorrecta Then

                        'Capturo el Cupo del Haber
                        Dim patronhaber As String
                        If Regex.IsMatch(_html.ToLower(), ".*Cupo Haber [0-9]+\% en Función al .*".ToLower()) Then

                            If _html.Contains(groupSeparator) Then
                                ' The amount is taken as the digits right after the previous
                                ' month's year. For example, with "." grouping, "," decimals and
                                ' FechaHoy in January 2024, the prefix is 2023, and
                                ' "202315.000,00" captures "15.000,00".
                                patronhaber = FechaHoy.AddMonths(-1).Year & "([0-9]{0,3}(" & Regex.Escape(groupSeparator) & "[0-9]{3})*(" & Regex.Escape(decimalSeparator) & "[0-9]{2}))"
                            Else
                                patronhaber = FechaHoy.AddMonths(-1).Year & "([0-9]{0,2}([0-9]{3})*(" & Regex.Escape(decimalSeparator) & "[0-9]{2}))"
                            End If

                            Dim _Patron As String = patronhaber

                            Dim EncotradoHaber As MatchCollection = Regex.Matches(_html, _Patron, RegexOptions.IgnoreCase)

                            ' Each match overwrites cupo_haber, so the last match on the line
                            ' wins.
                            For Each m As Match In EncotradoHaber
                                If IsNumeric(m.Groups(1).Value) Then
                                    Me.cupo_haber = CDec(m.Groups(1).Value)
                                Else
                                    Me.cupo_haber = ParsearDecimal(m.Groups(1).Value)
                                End If
                            Next
                        End If

                        'Capturo el Cupo Afectado
                        If _html.ToLower().Contains("Cupo afectado a la fecha".ToLower()) Then
                            ' The trailing \s requires whitespace after the two decimals; as with
                            ' haber, the last numeric match wins.
                            Dim patronAfectado As String = "([0-9]{0,3}(" & Regex.Escape(groupSeparator) & "[0-9]{3})*(" & Regex.Escape(decimalSeparator) & "[0-9]{2}\s))"
                            Dim EncotradoAfectado As MatchCollection = Regex.Matches(_html, patronAfectado, RegexOptions.IgnoreCase)

                            For Each m As Match In EncotradoAfectado
                                If IsNumeric(m.Groups(1).Value) Then
                                    Me.cupo_afectado = CDec(m.Groups(1).Value)
                                End If
                            Next
                        End If

                        'Capturo el Cupo Disponible
                        If _html.ToLower().Contains("Cupo Disponible Actual".ToLower()) Then
                            _html = _html.ToLower().Replace("Cupo Disponible Actual".ToLower(), "")
                            Dim patronDisponible As String = "([0-9]{0,3}(" & Regex.Escape(groupSeparator) & "[0-9]{3})*(" & Regex.Escape(decimalSeparator) & "[0-9]{2}))"
                            Dim EncotradoDisponible As MatchCollection = Regex.Matches(_html, patronDisponible, RegexOptions.IgnoreCase)

                            For Each m As Match In EncotradoDisponible
                                If IsNumeric(m.Groups(1).Value) Then
                                    ' The first numeric match ends the whole handler. Non-numeric
                                    ' matches go through ParsearDecimal, and the loop keeps going.
                                    Me.cupo_disponible = CDec(m.Groups(1).Value)
                                    Exit Sub
                                Else
                                    Me.cupo_disponible = ParsearDecimal(m.Groups(1).Value)
                                End If
                            Next
                            ' Stops the line scan after the disponible line, so lines below it are
                            ' never parsed.
                            Exit For
                        End If
                    End If
                Next
            End If

        End If
    End Sub

    ''' <summary>
    ''' Keeps only digits and the decimal separator, in order, and returns as soon as two characters
    ''' follow the separator. For example, with "," as the decimal separator, "1.234,56" becomes
    ''' "1234,56", which converts to 1234.56.
    ''' </summary>
    Private Function ParsearDecimal(ByVal Num As String) As Decimal

        Dim cadena As String = Num
        Dim cadenaADevolver As String = ""
        Dim coincidencias As Integer = 0
        For Each caracter As Char In cadena
            If IsNumeric(caracter) Or caracter = decimalSeparator Then
                cadenaADevolver = cadenaADevolver & caracter
                If cadenaADevolver.Contains(decimalSeparator) Then
                    If coincidencias = 2 And IsNumeric(cadenaADevolver) Then
                        Return CDec(cadenaADevolver)
                    End If
                    coincidencias += 1
                End If
            End If
        Next
    End Function

#Region "Propiedades y Objetos"


    ''' <summary>
    ''' Read once when the object is created; these separators build the haber, afectado and
    ''' disponible patterns and are used by ParsearDecimal.
    ''' </summary>
    Private nfi As NumberFormatInfo = CultureInfo.CurrentCulture.NumberFormat
    Private currencySymbol As String = nfi.CurrencySymbol
    Private symbolPrecedesIfPositive As Boolean = (nfi.CurrencyPositivePattern Mod 2 = 0)
    Private groupSeparator As String = nfi.CurrencyGroupSeparator
    Private decimalSeparator As String = nfi.CurrencyDecimalSeparator
#End Region

    ''' <summary>
    ''' Se elimina el cartel de Alerta
    ''' </summary>
    Private Sub InjectAlertBlocker()
        ' Empty Salir definition, the same as in Ecom; it needs a head element in the loaded
        ' document.
        Dim doc = Web.Document
        Dim head As HtmlElement = doc.GetElementsByTagName("head")(0)
        Dim script As HtmlElement = doc.CreateElement("script")
        Dim funcion As String = "function Salir()  { };"
        script.SetAttribute("text", funcion)
        head.AppendChild(script)
    End Sub
End Class
