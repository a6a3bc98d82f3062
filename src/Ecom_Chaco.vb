' Drives an embedded WebBrowser through a remote site's login and query pages to read an
' employee's salary quota amounts, and separately runs a document-number search on a public list
' page. getCupo stores the inputs, starts navigation and pumps messages until the
' DocumentCompleted handler has passed the login, search and result pages and parsed cupo_haber,
' cupo_afectado and cupo_disponible. Parsing only starts at the page line that names the chosen
' jurisdiccion, whose "id - name" text comes from the jurisdicciones table. Amount patterns are
' built from the current culture's currency separators, so page amounts must use that same format.
' uif_list_terrorist follows the same navigate-and-wait shape, driven by a three-state flag.
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports System.Globalization

Public Class ecomchaco

    ''' <summary>
    ''' One browser instance is shared by getCupo and the handler, and its DocumentCompleted events
    ''' drive every step from login to result.
    ''' </summary>
    Private WithEvents Web As New WebBrowser
    ''' <summary>
    ''' These separators feed every amount regex and ParsearDecimal. With "." grouping and ","
    ''' decimals, an amount is expected to look like 12.345,67.
    ''' </summary>
    Private nfi As NumberFormatInfo = CultureInfo.CurrentCulture.NumberFormat
    Dim currencySymbol As String = nfi.CurrencySymbol
    Dim symbolPrecedesIfPositive As Boolean = (nfi.CurrencyPositivePattern Mod 2 = 0)
    Dim groupSeparator As String = nfi.CurrencyGroupSeparator
    Dim decimalSeparator As String = nfi.CurrencyDecimalSeparator


    Private Property documento As Integer
    Private Property usuario As String
    Private Property clave As String
    Private Property Jurisdiccion As jurisdicciones
    Public Property cupo_haber As Decimal
    Public Property cupo_afectado As Decimal
    Public Property cupo_disponible As Decimal
    Public Property html As String
    Public Property htmlInterpretado As String
    ''' <summary>
    ''' Nothing for a Date is its default value, which FechaHoy reads as "not set".
    ''' </summary>
    Private _fechahoy As Date = Nothing
    Private _cupoLeido As Boolean


    Public ReadOnly Property disponible_Al50 As Decimal
        Get
            ' Takes 50/60 of cupo_haber and subtracts what is already committed. For example, a
            ' haber of 60000 with 10000 afectado gives 50000 - 10000 = 40000.
            disponible_Al50 = (((cupo_haber * 50) / 60) - cupo_afectado)
        End Get
    End Property

    Public Property FechaHoy() As Date
        Get
            ' On the first read with no value set, the current time is stored, so later reads
            ' return that same instant.
            If _fechahoy = Nothing Then
                _fechahoy = Now()
            End If
            Return _fechahoy
        End Get
        Set(ByVal value As Date)
            _fechahoy = value
        End Set
    End Property

    Public Sub getCupo(Usuario As String, Clave As String, Documento As Integer, Jurisdiccion As Integer, Fecha As Date)
        ' Set before delegating, so the year in the cupo haber pattern comes from Fecha and not
        ' from Now.
        FechaHoy = Fecha
        Call getCupo(Usuario, Clave, Documento, Jurisdiccion)
    End Sub

    ''' <summary>
    ''' Blocks until the result page has been handled and leaves the amounts in the public
    ''' properties. Jurisdiccion must be an id present in lstJurisdicciones.
    ''' </summary>
    Public Sub getCupo(Usuario As String, Clave As String, Documento As Integer, Jurisdiccion As Integer)

        '        20 = "ADM. TRIBUTARIA PROVINCIAL"
        '21 = "POLICIA DEL CHACO"
        '22 = "S.U.O.P.E."

        Me.usuario = Usuario
        Me.clave = Clave
        Me.documento = Documento
        ' A throwaway instance is created only to reach the table. Find returns Nothing for an
        ' unlisted id such as 38.
        Me.Jurisdiccion = New jurisdicciones
        Me.Jurisdiccion = Me.Jurisdiccion.lstJurisdicciones.Find(Function(x) x.id = Jurisdiccion)

        Web.ScriptErrorsSuppressed = True
        ' Cleared so the wait loop below ends only on this call's result page and not on a flag
        ' left from an earlier call.
        _cupoLeido = False
        Web.Navigate("https://www.ecomchaco.com.ar/Mutuales/Mutuales.htm")

        ' Blocks the caller while pumping messages, until the quota page (P010_01.asp) has been
        ' read. DocumentCompleted runs on this thread only through these DoEvents calls.
        While True
            If Web.ReadyState = WebBrowserReadyState.Complete And _cupoLeido Then
                Exit While
            End If
            Application.DoEvents()
        End While

    End Sub
    ''' <summary>
    ''' Runs for each completed document, and the URL suffix picks the step. Each step's click or
    ''' submit loads the page that the next branch handles: Login.asp, then main.asp, then
    ''' P010_01.asp.
    ''' </summary>
    Private Sub web_DocumentCompleted(ByVal sender As Object, ByVal e As WebBrowserDocumentCompletedEventArgs) Handles Web.DocumentCompleted

        Call InjectAlertBlocker() 'Inyecto este script par "deshabilitar" cosas jodidas de ecom. Ej: mensajes de vencimiento...

        Dim w As HtmlWindow = Web.Document.Window

        If e.Url.ToString.EndsWith("Login.asp") Then

            ' The login fields live inside the frame named "Contenido", not in the top document.
            w.Frames("Contenido").Document.GetElementById("txtOpe").SetAttribute("Value", usuario)
            w.Frames("Contenido").Document.GetElementById("txtClave").SetAttribute("Value", clave)
            w.Frames("Contenido").Document.GetElementById("btnEnviar1").InvokeMember("Click")

        End If

        If e.Url.ToString.EndsWith("main.asp") Then

            ' Param01 receives the document number and R1 the value "P010". Submitting Form1 leads
            ' to P010_01.asp.
            w.Frames("Contenido").Document.GetElementById("Param01").SetAttribute("value", documento)
            w.Frames("Contenido").Document.GetElementById("R1").SetAttribute("value", "P010")
            w.Frames("Contenido").Document.GetElementById("Form1").InvokeMember("submit")

        End If

        If e.Url.ToString.EndsWith("P010_01.asp") Then
            ' Set before parsing, so getCupo's loop can end once the browser is idle even if no
            ' amount is found.
            _cupoLeido = True

            'P005_02
            '  Activo siguiendo la secuencia utilizada en "P005_02" Carga del Nº de C.I.,
            'CUIL, Apellido, Estado Civil, Cantidad de Hijos y Haberes, correspondiente al
            'personal de la Administración Pública

            'Cargo los datos de la página si estas se encuentran con acceso Valido.
            '---------------------------------------------------------------------------------
            'Cargamos todos los datos de la página  y los separamos por líneas de texto
            Me.html = w.Frames("Contenido").Document.All(0).InnerHtml
            Me.htmlInterpretado = w.Frames("Contenido").Document.All(0).InnerText

            ' Becomes true once and stays true, so every line after the jurisdiction line is also
            ' scanned.
            Dim vOkJuris As Boolean = False
            If Me.htmlInterpretado.Length > 0 Then
                Dim vArray As String() = Me.htmlInterpretado.Split(vbCrLf)
                For b = 0 To vArray.Length - 1
                    Dim registro As String = vArray(b)


                    ' For id 21 this looks for "21 - policia del chaco" anywhere in the lowercased
                    ' line.
                    If registro.ToLower.Contains(Jurisdiccion.vDescripComp.ToLower) Then
                        vOkJuris = True
                    End If

                    If vOkJuris Then


                        'Cupo Haber 50% en Función al 2017
                        'Debemos Buscar Cupo Haber 50% en Función al 2017

                        If Regex.IsMatch(registro.ToLower, ".*Cupo Haber [0-9]+\% en Función al .*".ToLower) Then
                            Dim vPattern As String

                            If registro.Contains(groupSeparator) Then
                                ' The amount must follow directly after the year of the month
                                ' before FechaHoy, so a FechaHoy in January uses the previous
                                ' year. With "." and ",", the year followed by 12.345,67 captures
                                ' 12.345,67 in group 1.
                                vPattern = FechaHoy.AddMonths(-1).Year & "([0-9]{0,3}(" & Regex.Escape(groupSeparator) & "[0-9]{3})*(" & Regex.Escape(decimalSeparator) & "[0-9]{2}))"
                            Else
                                ' Used when the line has no group separator: up to two digits and
                                ' then groups of three, so 12345,67 splits as 12, 345 and ,67.
                                vPattern = FechaHoy.AddMonths(-1).Year & "([0-9]{0,2}([0-9]{3})*(" & Regex.Escape(decimalSeparator) & "[0-9]{2}))"
                            End If
                            ' Each match overwrites cupo_haber, so the last match on the line
                            ' wins. Text that IsNumeric accepts is converted directly, and
                            ' anything else goes through ParsearDecimal.
                            For Each aMatch As Match In Regex.Matches(registro, vPattern, RegexOptions.IgnoreCase)
                                If IsNumeric(aMatch.Groups(1).Value) Then
                                    cupo_haber = aMatch.Groups(1).Value
                                Else
                                    cupo_haber = ParsearDecimal(aMatch.Groups(1).Value)
                                End If
                            Next
                        End If
                        'Cupo afectado ****Cupo afectado a la fecha
                        If registro.ToLower.Contains("Cupo afectado a la fecha".ToLower) Then
                            ' Needs a whitespace character after the two decimals, so an amount
                            ' that ends its line without trailing space is not taken. The last
                            ' numeric match wins.
                            Dim vPattern As String = "([0-9]{0,3}(" & Regex.Escape(groupSeparator) & "[0-9]{3})*(" & Regex.Escape(decimalSeparator) & "[0-9]{2}\s))"
                            For Each aMatch As Match In Regex.Matches(registro, vPattern, RegexOptions.IgnoreCase)
                                If IsNumeric(aMatch.Groups(1).Value) Then
                                    cupo_afectado = aMatch.Groups(1).Value
                                End If
                            Next
                        End If
                        'Cupo Disponible ****Cupo Disponible Actual
                        If registro.ToLower.Contains("Cupo Disponible Actual".ToLower) Then
                            registro = registro.ToLower.Replace("Cupo Disponible Actual".ToLower, "")
                            Dim vPattern As String = "([0-9]{0,3}(" & Regex.Escape(groupSeparator) & "[0-9]{3})*(" & Regex.Escape(decimalSeparator) & "[0-9]{2}))"
                            For Each aMatch As Match In Regex.Matches(registro, vPattern, RegexOptions.IgnoreCase)
                                If IsNumeric(aMatch.Groups(1).Value) Then
                                    cupo_disponible = aMatch.Groups(1).Value
                                    ' The first numeric amount ends the whole handler at once, so
                                    ' no later lines are read.
                                    Exit Sub
                                Else
                                    cupo_disponible = ParsearDecimal(aMatch.Groups(1).Value)
                                End If
                            Next

                            ' When no numeric match exits first, scanning stops after this line,
                            ' and cupo_disponible keeps the last ParsearDecimal result.
                            Exit For
                        End If
                    End If 'Si la jurisdicción esta en ok
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Keeps only digits and the decimal separator, and returns as soon as two characters follow
    ''' the separator. Trace for "1.234,56" with ",": the result grows to 1234, then 1234, sets the
    ''' count to 1, then 1234,5 raises it to 2, and 1234,56 returns 1234.56. Input that never gets
    ''' that far returns 0.
    ''' </summary>
    Private Function ParsearDecimal(Num As String) As Decimal
        Dim cantDecimales As Integer
        Dim vNumero As String = ""
        For Each n As Char In Num
            If IsNumeric(n) Or n = decimalSeparator Then
                vNumero &= n
                If vNumero.Contains(decimalSeparator) Then
                    If cantDecimales = 2 And IsNumeric(vNumero) Then
                        Return CDec(vNumero)
                    Else
                        cantDecimales += 1
                    End If
                End If
            End If
        Next
        Return 0.0

    End Function

    ''' <summary>
    ''' Appends a script to the top document's head that defines an empty Salir function, so page
    ''' calls to Salir do nothing. It runs on every completed document, including frame loads.
    ''' </summary>
    Private Sub InjectAlertBlocker()
        With Me.Web.Document
            Dim head As HtmlElement = .GetElementsByTagName("head")(0)
            Dim scriptEl As HtmlElement = .CreateElement("script")
            scriptEl.SetAttribute("text", $"function Salir()  {{ }};")
            head.AppendChild(scriptEl)
        End With
    End Sub
End Class

''' <summary>
''' Pairs a jurisdiction id with its name. vDescripComp gives the text that getCupo looks for in the
''' result page.
''' </summary>
Public Class jurisdicciones

    Public Property id As Integer
    Public Property jurisdiccion As String

    Dim _lstJurisdicciones As List(Of jurisdicciones)
    ''' <summary>
    ''' Builds the table on first call and caches it per instance. The ids are not contiguous: 38,
    ''' 41 and 43 are absent.
    ''' </summary>
    Public Function lstJurisdicciones() As List(Of jurisdicciones)
        If _lstJurisdicciones Is Nothing Then
            _lstJurisdicciones = New List(Of jurisdicciones)
            _lstJurisdicciones.Add(New jurisdicciones(1, "PODER LEGISLATIVO"))
            _lstJurisdicciones.Add(New jurisdicciones(2, "SEC GRAL DE LA GOBERNACION"))
            _lstJurisdicciones.Add(New jurisdicciones(3, "MRIO.DE GOB.JUST, SEG.Y TRAB."))
            _lstJurisdicciones.Add(New jurisdicciones(4, "MRIO.DE ECONOMIA"))
            _lstJurisdicciones.Add(New jurisdicciones(5, "MRIO.DE LA PRODUCCION"))
            _lstJurisdicciones.Add(New jurisdicciones(6, "MRIO.DE SALUD PUBL.Y ACC.SOC."))
            _lstJurisdicciones.Add(New jurisdicciones(7, "CASA DEL CHACO"))
            _lstJurisdicciones.Add(New jurisdicciones(8, "TRIBUNAL DE CUENTAS"))
            _lstJurisdicciones.Add(New jurisdicciones(9, "PODER JUDICIAL"))
            _lstJurisdicciones.Add(New jurisdicciones(10, "I.P.D.U.V. - VIVIENDAS"))
            _lstJurisdicciones.Add(New jurisdicciones(11, "MRIO. DE ECON., PROD. Y EMPLEO"))
            _lstJurisdicciones.Add(New jurisdicciones(12, "LOTERIA CHAQUEÑA"))
            _lstJurisdicciones.Add(New jurisdicciones(13, "VIALIDAD PROVINCIAL"))
            _lstJurisdicciones.Add(New jurisdicciones(14, "INSTITUTO DE COLONIZACION"))
            _lstJurisdicciones.Add(New jurisdicciones(15, "Inst. Invest. Forest.Y Agrop."))
            _lstJurisdicciones.Add(New jurisdicciones(16, "IN.S.S.SE.P. - Activos"))
            _lstJurisdicciones.Add(New jurisdicciones(17, "TRIBUNAL ELECTORAL"))
            _lstJurisdicciones.Add(New jurisdicciones(18, "FISCALIA DE ESTADO"))
            _lstJurisdicciones.Add(New jurisdicciones(19, "CONTADURIA GENERAL"))
            _lstJurisdicciones.Add(New jurisdicciones(20, "ADM. TRIBUTARIA PROVINCIAL"))
            _lstJurisdicciones.Add(New jurisdicciones(21, "POLICIA DEL CHACO"))
            _lstJurisdicciones.Add(New jurisdicciones(22, "S.U.O.P.E."))
            _lstJurisdicciones.Add(New jurisdicciones(23, "SUBSEC. DE OBRAS PUBLICA"))
            _lstJurisdicciones.Add(New jurisdicciones(24, "A.P.A. - ADM.PROV. DEL AGUA"))
            _lstJurisdicciones.Add(New jurisdicciones(25, "I.D.A.CH. - INT.DEL ABORIGEN"))
            _lstJurisdicciones.Add(New jurisdicciones(26, "TESORERIA GENERAL"))
            _lstJurisdicciones.Add(New jurisdicciones(27, "FISCALIA DE INVEST.ADMINIST"))
            _lstJurisdicciones.Add(New jurisdicciones(28, "MINISTERIO DESARROLLO SOCIAL"))
            _lstJurisdicciones.Add(New jurisdicciones(29, "MRIO.DE EDUCACION, CULT.C. Y T"))
            _lstJurisdicciones.Add(New jurisdicciones(30, "FO.NA.VI - FDO. NAC.DE LA VIV."))
            _lstJurisdicciones.Add(New jurisdicciones(31, "FONDO ESP. DE RET. VOLUNTARIOS"))
            _lstJurisdicciones.Add(New jurisdicciones(32, "MRIO DE PLANIFICACION Y AMB"))
            _lstJurisdicciones.Add(New jurisdicciones(33, "SEC DE INVERSIONES Y AS. INT."))
            _lstJurisdicciones.Add(New jurisdicciones(34, "INSTITUTO DE CULTURA"))
            _lstJurisdicciones.Add(New jurisdicciones(35, "IN.S.S.SE.P. - JUBILADOS"))
            _lstJurisdicciones.Add(New jurisdicciones(36, "SERVICIO PENITENCIARIO"))
            _lstJurisdicciones.Add(New jurisdicciones(37, "INST. PROV. INCL. DE PERSONAS"))
            _lstJurisdicciones.Add(New jurisdicciones(39, "ADM. PUERTO DE BARRANQUERAS"))
            _lstJurisdicciones.Add(New jurisdicciones(40, "CONSEJO DE LA MAGISTRATURA"))
            _lstJurisdicciones.Add(New jurisdicciones(42, "INSTITUTO DE TURISMO DEL CHACO"))
            _lstJurisdicciones.Add(New jurisdicciones(44, "FONDO ESPECIAL RETIRO LEY 6636"))
            _lstJurisdicciones.Add(New jurisdicciones(45, "MIN. DESA. URBANO Y TERRIT."))
            _lstJurisdicciones.Add(New jurisdicciones(46, "SECRETARIA DE DERECHOS HUMANOS"))
        End If
        Return _lstJurisdicciones
    End Function

    Public Sub New(ID As Integer, Juri As String)
        Me.id = ID
        Me.jurisdiccion = Juri
    End Sub
    Public Sub New()
        Me.id = 0
        Me.jurisdiccion = ""
    End Sub

    Public ReadOnly Property vDescripComp As String
        Get
            ' For id 21 this gives "21 - POLICIA DEL CHACO".
            vDescripComp = Me.id & " - " & Me.jurisdiccion
        End Get
    End Property

End Class

''' <summary>
''' Searches a public list page by document number and returns the results block's text in salida.
''' </summary>
Public Class uif_list_terrorist

    Private Property documento As Integer
    Private Property nombre As String
    ''' <summary>
    ''' Nothing means the search page has not loaded yet, False means the search has been submitted,
    ''' and True means the results have been read.
    ''' </summary>
    Private Consulte As Boolean? = Nothing
    Private WithEvents Web As New WebBrowser
    Public Property salida As String

    Public Sub getResult(Documento As Integer, Nombre As String)
        Me.documento = Documento
        Me.nombre = Nombre
        Me.Web.ScriptErrorsSuppressed = True
        Me.Web.Navigate("https://www.uif.gov.ar/lut/Vista/List-of-terrorist.aspx")

        While True
            ' When Consulte is Nothing, the And gives Nothing, which If treats as false, so the
            ' loop keeps pumping until the results are read.
            If Web.ReadyState = WebBrowserReadyState.Complete And Consulte Then
                Exit While
            End If
            Application.DoEvents()
        End While

    End Sub
    Private Sub web_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles Web.DocumentCompleted
        ' The first completed page is the search form. The document number goes into the text box
        ' and Find is clicked.
        If Not Consulte.HasValue Then

            Consulte = False
            Me.Web.Document.GetElementById("ctl00_cphMain_txtArgv").SetAttribute("Value", Me.documento)
            Me.Web.Document.GetElementById("ctl00_cphMain_btnFind").InvokeMember("Click")

        Else
            ' The next completed page holds the results. Its list text is copied into salida,
            ' which lets getResult return.
            Consulte = True
            Me.salida = Me.Web.Document.GetElementById("ctl00_cphMain_dlstPersons").InnerText

        End If

    End Sub

End Class
