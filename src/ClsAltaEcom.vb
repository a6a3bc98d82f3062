Imports System.Windows.Forms
Imports modEntities
Imports MySql.Data.MySqlClient

''' <summary>
''' Motor de facturacion contra ECOM. Baja la factura a una operacion encolada
''' (ecom_alta) y, segun el parametro CARGA_ECOM_AUTOMATICA, la informa enseguida
''' o la deja para ser enviada despues desde la ventana correspondiente.
'''
'''   - ORDEN BENEFICIO  -> descripcion = "OC" + nro factura + "-" + legajo del proveedor de la orden.
'''   - VENTA de servicios -> descripcion = "FC" + nro factura, con el legajo de ECOM_PROVEEDOR_SERVICIOS.
'''   - El asociado se descuenta por haberes: se manda su tipo+numero de documento
'''     y su jurisdiccion.
''' </summary>
Public Class ClsAltaEcom

    Public Const PREFIJO_ORDEN As String = "OC"
    Public Const PREFIJO_SERVICIO As String = "FC"

    Public Const MOTIVO_YA_ENCOLADA As String = "La operacion ya estaba encolada (mismo dni, comprobante y proveedor)."

    ''' <summary>
    ''' Con USA_ECOM=0 no hace nada. Con USA_ECOM=1 encola la operacion y, si corresponde
    ''' al parametro CARGA_ECOM_AUTOMATICA, la informa enseguida.
    ''' </summary>
    Public Shared Sub ProcesarVenta(ByRef Factura As factura)

        ' With USA_ECOM off nothing is queued, sent or logged, so skipped invoices leave no trace
        ' either.
        If Not ClsEcomConfig.UsaEcom Then
            Exit Sub
        End If

        Try
            ' This runs on the session connection with no transaction, so the insert is committed
            ' on its own and is not undone if the later send fails.
            Dim _Resultado As ClsEncoladoResultado = EncolarDesdeFactura(Factura, ClsVariablesSesion.Instancia.getConn)

            ' Encolada is False both for invoices that do not qualify and for duplicates; Loguear
            ' drops the duplicate reason.
            If Not _Resultado.Encolada Then
                Loguear(Factura, _Resultado.Motivo)
                Exit Sub
            End If

            ' The send is only tried after a successful insert, so a send always refers to a
            ' queued row.
            EnviarSiAutomatico(_Resultado.Operacion)
        Catch ex As Exception
            ' Any exception from evaluating, inserting or sending is logged and swallowed so that
            ' saving the invoice still completes.
            Loguear(Factura, "Excepcion: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Informa enseguida la operacion a ECOM. Solo actua cuando el parametro
    ''' CARGA_ECOM_AUTOMATICA esta en 1.
    ''' </summary>
    Public Shared Sub EnviarSiAutomatico(ByRef Op As ecom_alta)

        ' A Nothing operation is accepted and ignored, which lets callers pass a result's
        ' Operacion without checking Encolada.
        If Op Is Nothing OrElse Not ClsEcomConfig.CargaAutomatica Then
            Exit Sub
        End If

        ClsEnvioEcom.EnviarUna(Op)

    End Sub

    Private Shared Sub Loguear(ByRef Factura As factura, motivo As String)
        ' An empty reason and the already-queued reason are not logged, so saving the same invoice
        ' twice writes no log entry.
        If motivo = "" OrElse motivo = MOTIVO_YA_ENCOLADA Then
            Exit Sub
        End If

        Try
            ' "?" keeps the log entry readable when no invoice object was passed.
            Dim _ID As String = If(Factura Is Nothing, "?", Factura.nro_factura)
            Dim _Log As New log("ECOM SIN INFORMAR", "factura", "Factura " & _ID & ": " & motivo)

            With ClsVariablesSesion.Instancia
                _Log.Insert(.getConn)
            End With
        Catch ex As Exception
            ' El log nunca debe romper la facturacion.
        End Try
    End Sub

    ''' <summary>
    ''' Solo baja la factura a ecom_alta, sin enviar a ECOM, aunque CARGA_ECOM_AUTOMATICA
    ''' este prendido. Queda PENDIENTE. Las que no corresponde encolar se registran en log.
    ''' Nunca lanza.
    ''' </summary>
    Public Shared Sub EncolarVenta(ByRef Factura As factura)

        If Not ClsEcomConfig.UsaEcom Then
            Exit Sub
        End If

        Try
            ' EnviarSiAutomatico is never called here, so the row stays PENDIENTE whatever
            ' CARGA_ECOM_AUTOMATICA says.
            Dim _Resultado As ClsEncoladoResultado = EncolarDesdeFactura(Factura, ClsVariablesSesion.Instancia.getConn)

            If Not _Resultado.Encolada Then
                Loguear(Factura, _Resultado.Motivo)
            End If
        Catch ex As Exception
            Loguear(Factura, "Excepcion: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Encola, sin enviar nada a ECOM, todas las facturas del rango que no estan
    ''' encoladas ni enviadas. Las que no corresponde encolar se registran en log.
    ''' Devuelve un resumen para mostrar en un aviso.
    ''' </summary>
    Public Shared Function EncolarSinInformar(desde As Date,
                                              hasta As Date,
                                              Optional ByRef Progress As ProgressBar = Nothing,
                                              Optional ByRef Lba As Label = Nothing) As String

        Dim _Conn As MySqlConnection = ClsVariablesSesion.Instancia.getConn
        Dim _Ids As List(Of Integer) = ecom_alta.IdsFacturasSinInformar(desde, hasta, _Conn)

        If Progress IsNot Nothing Then
            Progress.Minimum = 0
            Progress.Value = 0
            ' The maximum is at least 1 so the bar stays valid and the percentage below never
            ' divides by zero. With no candidates the loop does not run.
            Progress.Maximum = Math.Max(_Ids.Count, 1)
        End If

        Dim _Cargadas As Integer = 0
        ' No corresponden a ECOM: se agrupan por el motivo y se registran en log.
        Dim _NoCorresponde As New Dictionary(Of String, Integer)

        For Each _Id As Integer In _Ids
            Try
                Dim _Factura As New factura()
                _Factura.FillByfactura(_Id, _Conn)

                ' No transaction is passed, so each invoice is inserted on its own. A failure on
                ' one invoice does not undo the ones already queued.
                Dim _Res As ClsEncoladoResultado = EncolarDesdeFactura(_Factura, _Conn)

                If _Res.Encolada Then
                    _Cargadas += 1
                Else
                    ' An empty reason is counted as "sin motivo", but the original empty reason is
                    ' what reaches Loguear, which skips it. Duplicates are counted in the summary
                    ' but not logged.
                    Dim _Motivo As String = If(_Res.Motivo = "", "sin motivo", _Res.Motivo)
                    If _NoCorresponde.ContainsKey(_Motivo) Then
                        _NoCorresponde(_Motivo) += 1
                    Else
                        _NoCorresponde(_Motivo) = 1
                    End If
                    Loguear(_Factura, _Res.Motivo)
                End If
            Catch ex As Exception
                ' Exceptions are only counted in the summary and are not written to the log.
                Dim _Otro As String = "Excepcion: " & ex.Message
                If _NoCorresponde.ContainsKey(_Otro) Then
                    _NoCorresponde(_Otro) += 1
                Else
                    _NoCorresponde(_Otro) = 1
                End If
            End Try

            If Progress IsNot Nothing Then
                Progress.Value += 1
                If Lba IsNot Nothing Then
                    ' For example, 3 of 8 invoices done shows "37.5%".
                    Lba.Text = Math.Round(Progress.Value * 100 / Progress.Maximum, 2) & "%"
                End If
                ' DoEvents lets the form repaint the bar and the label between invoices during the
                ' long loop.
                Application.DoEvents()
            End If
        Next

        Dim _Msg As New Text.StringBuilder
        _Msg.AppendLine("Facturas candidatas: " & _Ids.Count)
        _Msg.AppendLine("Encoladas: " & _Cargadas)
        If _NoCorresponde.Count > 0 Then
            _Msg.AppendLine()
            _Msg.AppendLine("No corresponde informar:")
            For Each _De In _NoCorresponde
                _Msg.AppendLine("  " & _De.Value & " x " & _De.Key)
            Next
        End If
        _Msg.AppendLine()
        _Msg.AppendLine("No se envio nada a ECOM: quedaron PENDIENTE para revisar y mandar desde esta ventana.")

        Return _Msg.ToString

    End Function

    ''' <summary>
    ''' Dice que pasa con una factura respecto de ECOM. Usa la misma evaluacion que la
    ''' facturacion (Evaluar) y la vuelca a texto.
    ''' </summary>
    Public Shared Function Diagnosticar(facturaId As Integer) As String

        Dim _Msg As New Text.StringBuilder
        Dim _Conn As MySqlConnection = ClsVariablesSesion.Instancia.getConn

        _Msg.AppendLine("Parametro USA_ECOM: " & If(ClsEcomConfig.UsaEcom, "1 (la mutual informa a ECOM: los enganches de la facturacion encolan)", "0 (APAGADO: la facturacion no encola nada; nada se informa a ECOM)"))
        _Msg.AppendLine("Parametro CARGA_ECOM_AUTOMATICA: " & If(ClsEcomConfig.CargaAutomatica, "1 (se envia a ECOM en el momento de facturar)", "0 (no se envia al facturar; la operacion igual se encola y sale desde la ventana de envio)"))
        _Msg.AppendLine("Configuracion de ECOM completa: " & If(ClsEcomConfig.EstaConfigurado, "si", "NO (falta url, asociacion, usuario o clave)"))
        _Msg.AppendLine()

        Dim _Factura As New factura()
        _Factura.FillByfactura(facturaId, _Conn)

        ' An id of 0 after filling is taken to mean that no invoice has that id.
        If _Factura.id = 0 Then
            _Msg.AppendLine("No existe la factura con id " & facturaId & ".")
            Return _Msg.ToString
        End If

        _Msg.AppendLine("Factura " & _Factura.nro_factura & " (id " & _Factura.id & ")")
        _Msg.AppendLine("  tipo_factura : " & _Factura.tipo_factura & If(_Factura.tipo_factura = "ORDEN BENEFICIO", "  -> orden de beneficio", "  -> venta de servicios"))
        _Msg.AppendLine("  anulado      : " & _Factura.anulado)
        _Msg.AppendLine("  entidad_id   : " & _Factura.entidad_id)
        _Msg.AppendLine("  sucursal_id  : " & _Factura.sucursal_id)
        _Msg.AppendLine("  proveedor_id : " & _Factura.proveedor_id)
        _Msg.AppendLine()

        Dim _Ent As New entidad()
        Dim _JurEnt As String
        _Ent.FillByEntidad(_Factura.entidad_id, _Conn)
        _Msg.AppendLine("Asociado")
        _Msg.AppendLine("  nombre       : " & _Ent.AyN)
        _Msg.AppendLine("  documento    : " & _Ent.tipo_documento & " " & _Ent.nro_documento & "  -> codigo ECOM " & ecom_alta.TipoDocEcom(_Ent.tipo_documento))
        _JurEnt = _Ent.vJurisdiccionEcom
        _Msg.AppendLine("  caract. CLIENTE.JURISDICCION : " & If(_JurEnt = "", "NO TIENE (se usa la de defecto)", _JurEnt))
        _Msg.AppendLine("  jurisdiccion a informar      : " & JurisdiccionDe(_Ent, _Conn))
        _Msg.AppendLine()

        Dim _Cuotas As Integer = 0
        Dim _Venc As Date = Nothing
        Dim _Importe As Decimal = 0
        If DatosCuota(_Factura, _Conn, _Cuotas, _Venc, _Importe) Then
            _Msg.AppendLine("Cuenta corriente")
            _Msg.AppendLine("  cuotas       : " & _Cuotas)
            _Msg.AppendLine("  1er venc.    : " & _Venc.ToShortDateString)
            _Msg.AppendLine("  imp. cuota   : " & _Importe)
        Else
            _Msg.AppendLine("Cuenta corriente: NO tiene pago en cta cte (pagos cargados: " & If(_Factura.lst_Pago Is Nothing, 0, _Factura.lst_Pago.Count) & ")")
        End If
        _Msg.AppendLine()

        Dim _Encoladas As List(Of ecom_alta) = ecom_alta.FillListByFactura(_Factura.id, _Conn)
        ' When the invoice is already queued, the report stops here and Evaluar is not run.
        If _Encoladas.Count > 0 Then
            _Msg.AppendLine("YA ESTA EN ecom_alta:")
            For Each _Op In _Encoladas
                _Msg.AppendLine("  id=" & _Op.id & " estado=" & _Op.estado & " comprobante=" & _Op.comprobante & " prov=" & _Op.proveedor & " venc=" & _Op.vencimiento.ToShortDateString & " resp=" & _Op.respuesta)
            Next
            _Msg.AppendLine()
            _Msg.AppendLine("Si el estado es ENVIADA no aparece en la grilla salvo que elijas ver todas.")
            Return _Msg.ToString
        End If

        ' Only Evaluar is called, so the diagnostic never inserts anything.
        Dim _Resultado As ClsEncoladoResultado = Evaluar(_Factura, _Conn, Nothing)

        If _Resultado.Encolada Then
            _Msg.AppendLine("VEREDICTO: se puede informar. No esta encolada porque la factura se guardo")
            _Msg.AppendLine("con una version anterior, o por una ventana de facturacion sin enganche.")
        Else
            _Msg.AppendLine("VEREDICTO: no se encola. Motivo -> " & _Resultado.Motivo)
        End If

        Return _Msg.ToString

    End Function

    ''' <summary>
    ''' Evalua una factura guardada y, si corresponde informarla a ECOM, la
    ''' deja encolada (ecom_alta).
    ''' </summary>
    Public Shared Function EncolarDesdeFactura(ByRef Factura As factura, ByRef _Conexion As MySqlConnection, Optional ByRef _tran As MySqlTransaction = Nothing) As ClsEncoladoResultado

        Dim _Resultado As ClsEncoladoResultado = Evaluar(Factura, _Conexion, _tran)

        If Not _Resultado.Encolada Then
            Return _Resultado
        End If

        ' The insert joins _tran when one is given. Otherwise it runs on the connection alone.
        _Resultado.Operacion.Insert(_Conexion, _tran)

        Return _Resultado

    End Function

    Private Shared Function Evaluar(ByRef Factura As factura, ByRef _Conexion As MySqlConnection, ByRef _tran As MySqlTransaction) As ClsEncoladoResultado

        Dim _Resultado As New ClsEncoladoResultado

        ' The checks run in a fixed order and the first one that fails sets Motivo, so reordering
        ' them changes which reason is reported.
        If Factura Is Nothing OrElse Factura.id = 0 Then
            _Resultado.Motivo = "La factura no esta guardada."
            Return _Resultado
        End If

        ' Una factura anulada nunca se informa.
        If Factura.anulado <> 0 Then
            _Resultado.Motivo = "La factura esta anulada."
            Return _Resultado
        End If

        If Factura.tipo_factura <> "VENTA" AndAlso Factura.tipo_factura <> "ORDEN BENEFICIO" Then
            _Resultado.Motivo = "El comprobante es '" & Factura.tipo_factura & "': a ECOM solo se informan VENTA y ORDEN BENEFICIO."
            Return _Resultado
        End If

        Dim _Ent As New entidad()
        _Ent.FillByEntidad(Factura.entidad_id, _Conexion)
        If _Ent.id = 0 Then
            _Resultado.Motivo = "No se encontro la entidad " & Factura.entidad_id & "."
            Return _Resultado
        End If

        ' A return value of 0 means the document type has no ECOM code.
        Dim _TipoDoc As Integer = ecom_alta.TipoDocEcom(_Ent.tipo_documento)
        If _TipoDoc = 0 Then
            _Resultado.Motivo = "El tipo de documento '" & _Ent.tipo_documento & "' no se puede mapear a ECOM (espera DNI, LC o LE)."
            Return _Resultado
        End If

        If _Ent.nro_documento = 0 Then
            _Resultado.Motivo = "El asociado no tiene nro de documento cargado."
            Return _Resultado
        End If

        Dim _Jurisdiccion As String = JurisdiccionDe(_Ent, _Conexion)

        If _Jurisdiccion = "" Then
            _Resultado.Motivo = "El asociado no tiene cargada la caracteristica CLIENTE.JURISDICCION y no hay ECOM_JURISDICCION_DEFECTO configurada."
            Return _Resultado
        End If

        ' Cantidad de cuotas, vencimiento y monto de la 1ra cuota
        Dim _Cuotas As Integer = 0
        Dim _Vencimiento As Date = Nothing
        Dim _ImporteCuota As Decimal = 0

        If Not DatosCuota(Factura, _Conexion, _Cuotas, _Vencimiento, _ImporteCuota) Then
            _Resultado.Motivo = "La factura no tiene pago en cuenta corriente, asi que no se descuenta por haberes."
            Return _Resultado
        End If

        ' A first instalment of zero or less is rejected.
        If _ImporteCuota <= 0 Then
            _Resultado.Motivo = "El importe de la cuota es " & _ImporteCuota & "."
            Return _Resultado
        End If

        Dim _EsOrden As Boolean = (Factura.tipo_factura = "ORDEN BENEFICIO")
        Dim _Legajo As String = LegajoProveedor(Factura, _EsOrden, _Conexion)
        ' Only the last 5 characters of the legajo are sent as the provider code, for example
        ' "1234567" becomes "34567". The description still uses the full legajo.
        Dim _CodProveedor As String = Derecha(_Legajo, 5)

        If _CodProveedor = "" Then
            _Resultado.Motivo = If(_EsOrden, "El proveedor de la orden no tiene legajo cargado.", "Falta configurar ECOM_PROVEEDOR_SERVICIOS (legajo a informar en ventas de servicios).")
            Return _Resultado
        End If

        Dim _Comprobante As String = ComprobanteDe(Factura.nro_factura)

        If _Comprobante = "" Then
            _Resultado.Motivo = "No se pudo sacar el nro de comprobante de '" & Factura.nro_factura & "'."
            Return _Resultado
        End If

        ' Por si la misma operacion ya estaba encolada (p. ej. segundo click)
        If ecom_alta.Existe(CInt(_Ent.nro_documento), _Comprobante, _CodProveedor, _Conexion, _tran) Then
            _Resultado.Motivo = MOTIVO_YA_ENCOLADA
            Return _Resultado
        End If

        ' --- Se arma la operacion a enviar ---
        Dim _Op As New ecom_alta()

        _Op.factura_id = Factura.id
        _Op.proceso_id = Factura.proceso_id
        _Op.entidad_id = Factura.entidad_id
        _Op.dni = CInt(_Ent.nro_documento)
        _Op.tipo_doc = _TipoDoc
        _Op.jurisdiccion = _Jurisdiccion
        _Op.nya = Truncar(_Ent.AyN, 100)
        _Op.concepto = modFunciones.FuncUtiles.CerosAIzq(Factura.sucursal_id.ToString, 3, "0", True)
        _Op.proveedor = _CodProveedor
        _Op.comprobante = _Comprobante
        _Op.descripcion = ArmarDescripcion(Factura, _EsOrden, _Legajo)
        _Op.nro_cuotas = _Cuotas
        _Op.vencimiento = ecom_alta.VencimientoEcom(_Vencimiento)
        _Op.estado = "PENDIENTE"
        _Op.usuario_id = ClsVariablesSesion.Instancia.Usuario.id

        Dim _Entero As Integer = 0
        Dim _Deci As String = "00"
        ecom_alta.PartirImporte(_ImporteCuota, _Entero, _Deci)
        _Op.entero = _Entero
        _Op.deci = _Deci

        ' Setting Operacion is what makes Encolada True, so this must stay after every check.
        _Resultado.Operacion = _Op

        Return _Resultado

    End Function

    ''' <summary>Descripcion con la que se identifica el descuento en ECOM, limitada a 100.</summary>
    Public Shared Function ArmarDescripcion(ByRef Factura As factura, esOrden As Boolean, legajo As String) As String

        Dim _Desc As String

        If esOrden Then
            ' For example, "001-00003285" with legajo "1234" gives "OC001-00003285-1234". The full
            ' nro_factura is used here, not the comprobante.
            _Desc = PREFIJO_ORDEN & Factura.nro_factura & "-" & legajo
        Else
            _Desc = PREFIJO_SERVICIO & Factura.nro_factura
        End If

        ' Trimmed and cut to 100 characters, the same limit used for nya.
        Return Truncar(_Desc, 100)

    End Function

    ''' <summary>
    ''' Recalcula el comprobante y la descripcion de una operacion ya guardada a partir
    ''' de la factura (ComprobanteDe y ArmarDescripcion). No toca importe, cuotas ni
    ''' vencimiento. Solo toca operaciones aun no enviadas.
    ''' </summary>
    Public Shared Function ActualizarComprobante(ByRef Op As ecom_alta, ByRef Factura As factura, ByRef _Conexion As MySqlConnection, Optional ByRef _tran As MySqlTransaction = Nothing) As Boolean

        If Op Is Nothing OrElse Op.id = 0 OrElse Factura Is Nothing Then
            Return False
        End If

        ' An operation that has already been sent is never rewritten.
        If Op.estado = "ENVIADA" Then
            Return False
        End If

        Dim _EsOrden As Boolean = (Factura.tipo_factura = "ORDEN BENEFICIO")

        ' Only comprobante and descripcion are recomputed. The stored proveedor code stays as it
        ' was when the operation was queued.
        Op.comprobante = ComprobanteDe(Factura.nro_factura)
        Op.descripcion = ArmarDescripcion(Factura, _EsOrden, LegajoProveedor(Factura, _EsOrden, _Conexion))

        Return Op.Update(_Conexion, _tran)

    End Function

    ' ==========================================================================================
    ' Resolucion de datos.
    ' ==========================================================================================

    ''' <summary>
    ''' Jurisdiccion a informar (codigo ECOM): la del asociado; si no la tiene, la del
    ''' primer cliente_asociado; y si no, la de ECOM_JURISDICCION_DEFECTO.
    ''' </summary>
    Private Shared Function JurisdiccionDe(ByRef Ent As entidad, ByRef _Conexion As MySqlConnection) As String

        If Ent IsNot Nothing Then

            ' The order is the associate's own characteristic, then the first cliente_asociado,
            ' then the configured default. An empty result means none of them maps to an ECOM
            ' code.
            Dim _Jur As String = ecom_alta.JurisdiccionEcom(Ent.vJurisdiccionEcom)
            If _Jur <> "" Then
                Return _Jur
            End If

            Dim _Asociados As List(Of cliente_asociado) = cliente_asociado.FillListByCliente(Ent.id, _Conexion)
            If _Asociados IsNot Nothing AndAlso _Asociados.Count > 0 Then
                Dim _Jur2 As String = ecom_alta.JurisdiccionEcom(_Asociados(0).jurisdiccion)
                If _Jur2 <> "" Then
                    Return _Jur2
                End If
            End If

        End If

        Return ecom_alta.JurisdiccionEcom(ClsEcomConfig.JurisdiccionDefecto)

    End Function

    ''' <summary>
    ''' Legajo a informar: en las ordenes, el del proveedor de la orden si lo tiene;
    ''' si no, el proveedor de servicios configurado.
    ''' </summary>
    Private Shared Function LegajoProveedor(ByRef Factura As factura, esOrden As Boolean, ByRef _Conexion As MySqlConnection) As String

        ' An order whose provider has no legajo falls back to the services provider. The "no
        ' legajo" reason therefore only appears when ECOM_PROVEEDOR_SERVICIOS is also empty.
        If esOrden AndAlso Factura.proveedor_id > 0 Then
            Dim _Prov As New proveedor()
            _Prov.FillByproveedor(Factura.proveedor_id, _Conexion)
            If _Prov.legajo > 0 Then
                Return _Prov.legajo.ToString
            End If
        End If

        Return ClsEcomConfig.ProveedorServicios

    End Function

    ''' <summary>
    ''' Detecta si la factura generó Pago en Cta Cte y, si es así, cuántas cuotas y cuál es
    ''' el monto de la primera cuota
    ''' </summary>
    Private Shared Function DatosCuota(ByRef Factura As factura, ByRef _Conexion As MySqlConnection, ByRef cuotas As Integer, ByRef vencimiento As Date, ByRef importeCuota As Decimal) As Boolean

        If Factura.lst_Pago Is Nothing Then
            Return False
        End If

        ' The first payment with at least one instalment wins, and any later current-account
        ' payments are ignored.
        For Each _Pago As pago In Factura.lst_Pago
            If _Pago.PagoCtaCte IsNot Nothing AndAlso _Pago.PagoCtaCte.cuotas > 0 Then
                cuotas = _Pago.PagoCtaCte.cuotas
                vencimiento = _Pago.PagoCtaCte.vencimiento
                importeCuota = modFunciones.FuncUtiles.PrimerCuota(_Pago.importe, cuotas)
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Devuelve el nro de comprobante a informar, sin el punto de venta
    ''' (en nro_factura conviven '001-00003285' y '1-00002034'): solo los digitos,
    ''' hasta 8.
    ''' </summary>
    Public Shared Function ComprobanteDe(nroFactura As String) As String
        ' Examples: "001-00003285" becomes "00003285", "1-00002034" becomes "00002034",
        ' "123456789" with no dash becomes "23456789", and Nothing becomes "".
        Dim _s As String = If(nroFactura, "").Trim()
        Dim _partes() As String = _s.Split("-"c)
        ' Only the text after the last dash is kept, for example "A-12-345" gives "345".
        If _partes.Length >= 2 Then _s = _partes(_partes.Length - 1)
        _s = New String(_s.Where(Function(c) Char.IsDigit(c)).ToArray())
        Return Derecha(_s, 8)
    End Function

    Private Shared Function Derecha(s As String, largo As Integer) As String
        s = If(s, "")
        ' Keeps the last largo characters. Nothing is treated as "".
        If s.Length <= largo Then Return s
        Return s.Substring(s.Length - largo)
    End Function

    Private Shared Function Truncar(s As String, largo As Integer) As String
        ' Trims first and then keeps the first largo characters.
        s = If(s, "").Trim()
        If s.Length <= largo Then Return s
        Return s.Substring(0, largo)
    End Function

End Class
