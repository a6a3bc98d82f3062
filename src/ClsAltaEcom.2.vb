Imports MySql.Data.MySqlClient
Imports modEntities
Imports System.Windows.Forms
Imports modFunciones

''' <summary>
''' Disparador desde la venta y motor de encolado. No informa nada a ECOM: deja
''' la operacion como PENDIENTE y la subida la hace un operador desde la ventana
''' de envio.
'''
''' A ECOM se informan dos tipos de factura:
'''   - ORDEN BENEFICIO: se descuenta a los asociados por haberes y al proveedor
'''     se le hace el deposito.
'''   - VENTA: se cobra al asociado, no hay proveedor.
'''
''' Para esta version solo se cuenta lo que hay en cuenta corriente.
'''
''' El disparador solo entra cuando se confirma el comprobante original, no en
''' las impresiones. El proceso se toma de la factura.
''' </summary>
Public Class ClsAltaEcom

    ''' <summary> Motivo para cuando la factura ya esta encolada. </summary>
    Public Const MOTIVO_YA_ENCOLADA As String = "La operacion ya estaba encolada (mismo dni, comprobante y proveedor)."

    ''' <summary>
    ''' Prefijos del concepto que se manda a ECOM. En orden de beneficio: OC + nro de
    ''' factura + guion + legajo del proveedor. En venta de servicios: FC + nro de factura.
    ''' </summary>
    Public Const PREFIJO_ORDEN As String = "OC"
    Public Const PREFIJO_SERVICIO As String = "FC"

    ''' <summary>
    ''' Disparador unico para los enganches que ya estan puestos en la venta y la
    ''' facturacion (entra solo cuando se confirma el comprobante original, no en
    ''' impresiones). Deja la operacion como PENDIENTE y, si esta activada la carga
    ''' automatica, la envia. Si no se puede armar no la encola y loguea el motivo,
    ''' sin cortar la facturacion.
    ''' </summary>
    Public Shared Sub ProcesarVenta(ByRef Factura As factura)
        If Not ClsEcomConfig.UsaEcom Then Exit Sub
        Try
            Dim Res = EncolarDesdeFactura(Factura, _Conexion:=ClsVariablesSesion.Instancia.getConn)
            If Not Res.Encolada Then
                Loguear(Factura, Res.Motivo)
                Exit Sub
            End If
            EnviarSiAutomatico(Res.Operacion)
        Catch ex As Exception
            Loguear(Factura, "Excepcion: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Se manda a ECOM enseguida solo cuando este activada la carga automatica; si no
    ''' queda PENDIENTE para que la suba un operador desde la ventana de envio.
    ''' </summary>
    Public Shared Sub EnviarSiAutomatico(ByRef Op As ecom_alta)
        If Op Is Nothing Then Exit Sub
        If Not ClsEcomConfig.CargaAutomatica Then Exit Sub
        ClsEnvioEcom.EnviarUna(Op)
    End Sub

    ''' <summary>
    ''' Registra en el libro de incidencias el motivo por el que una factura no
    ''' fue encolada para ECOM. El motivo vacio y el de ya encolada no se registran.
    ''' Una falla al loguear nunca frena la facturacion.
    ''' </summary>
    Private Shared Sub Loguear(ByRef Factura As factura, ByVal motivo As String)
        If motivo = "" OrElse motivo = MOTIVO_YA_ENCOLADA Then Exit Sub
        Try
            Dim nro As String = If(Factura Is Nothing, "?", Factura.nro_factura)
            Dim L As New log("ECOM SIN INFORMAR", "factura", _
                "Factura " & nro & ": " & motivo)
            L.Insert(ClsVariablesSesion.Instancia.getConn, Nothing)
        Catch
            ' el log no puede frenar la facturacion
        End Try
    End Sub

    ''' <summary>
    ''' Encola la venta como PENDIENTE sin enviarla. Si no se puede armar loguea el
    ''' motivo, sin cortar la facturacion.
    ''' </summary>
    Public Shared Sub EncolarVenta(ByRef Factura As factura)
        If Not ClsEcomConfig.UsaEcom Then Exit Sub
        Try
            Dim Res = EncolarDesdeFactura(Factura, _Conexion:=ClsVariablesSesion.Instancia.getConn)
            If Not Res.Encolada Then
                Loguear(Factura, Res.Motivo)
            End If
        Catch ex As Exception
            Loguear(Factura, "Excepcion: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Encola (sin enviar) un rango de fechas: barre las facturas de ese rango que
    ''' aun no estan informadas y las deja PENDIENTE. Es independiente de USA_ECOM,
    ''' asi siempre se puede recuperar lo que quedo sin informar. Los motivos por los
    ''' que alguna no se puede encolar se loguean en el libro de incidencias.
    ''' Devuelve un texto resumen para mostrar.
    ''' </summary>
    Public Shared Function EncolarSinInformar(desde As Date, hasta As Date, _
                                              Optional ByRef Progress As ProgressBar = Nothing, _
                                              Optional ByRef Lba As Label = Nothing) As String
        Dim Conn As MySqlConnection = ClsVariablesSesion.Instancia.getConn
        Dim ids As List(Of Integer) = ecom_alta.IdsFacturasSinInformar(desde, hasta, Conn)
        If Not Progress Is Nothing Then
            Progress.Minimum = 0
            Progress.Value = 0
            Progress.Maximum = Math.Max(ids.Count, 1)
        End If
        Dim encoladas As Integer = 0
        Dim motivos As New Dictionary(Of String, Integer)
        For Each id As Integer In ids
            Try
                Dim F As New factura
                F.FillByfactura(id, Conn)
                Dim Res = EncolarDesdeFactura(F, Conn)
                If Res.Encolada Then
                    encoladas += 1
                Else
                    Dim m As String = If(Res.Motivo = "", "sin motivo", Res.Motivo)
                    If motivos.ContainsKey(m) Then
                        motivos(m) += 1
                    Else
                        motivos(m) = 1
                    End If
                    Loguear(F, Res.Motivo)
                End If
            Catch ex As Exception
                Dim m As String = "Excepcion: " & ex.Message
                If motivos.ContainsKey(m) Then
                    motivos(m) += 1
                Else
                    motivos(m) = 1
                End If
            End Try
            If Not Progress Is Nothing Then
                Progress.Value += 1
                If Not Lba Is Nothing Then
                    Lba.Text = Math.Round(Progress.Value * 100 / Progress.Maximum, 2) & "%"
                End If
                System.Windows.Forms.Application.DoEvents()
            End If
        Next
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("Facturas candidatas: " & ids.Count)
        sb.AppendLine("Encoladas: " & encoladas)
        If motivos.Count > 0 Then
            sb.AppendLine()
            sb.AppendLine("No corresponde informar:")
            For Each m As KeyValuePair(Of String, Integer) In motivos
                sb.AppendLine("  " & m.Value & " x " & m.Key)
            Next
        End If
        sb.AppendLine()
        sb.AppendLine("No se envio nada a ECOM: quedaron PENDIENTE para revisar y mandar desde esta ventana.")
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Diagnostico de por que una factura puntual no se esta encolando para ECOM.
    ''' No encola nada: solo arma un texto para el que esta mirando. Empieza por los
    ''' parametros USA_ECOM y CARGA_ECOM_AUTOMATICA: mientras USA_ECOM esta en 0 la
    ''' facturacion no encola nada.
    ''' </summary>
    Public Shared Function Diagnosticar(facturaId As Integer) As String
        Dim sb As New System.Text.StringBuilder
        Dim Conn As MySqlConnection = ClsVariablesSesion.Instancia.getConn

        sb.AppendLine("Parametro USA_ECOM: " & If(ClsEcomConfig.UsaEcom, _
            "1 (la mutual informa a ECOM: los enganches de la facturacion encolan)", _
            "0 (APAGADO: la facturacion no encola nada; nada se informa a ECOM)"))
        sb.AppendLine("Parametro CARGA_ECOM_AUTOMATICA: " & If(ClsEcomConfig.CargaAutomatica, _
            "1 (se envia a ECOM en el momento de facturar)", _
            "0 (no se envia al facturar; la operacion igual se encola y sale desde la ventana de envio)"))
        sb.AppendLine("Configuracion de ECOM completa: " & If(ClsEcomConfig.EstaConfigurado, "si", "NO (falta url, asociacion, usuario o clave)"))
        sb.AppendLine()
        Dim F As New factura
        F.FillByfactura(facturaId, Conn)
        If F.id = 0 Then
            sb.AppendLine("No existe la factura con id " & facturaId & ".")
            Return sb.ToString
        End If
        sb.AppendLine("Factura " & F.nro_factura & " (id " & F.id & ")")
        sb.AppendLine("  tipo_factura : " & F.tipo_factura & If(F.tipo_factura = "ORDEN BENEFICIO", _
            "  -> orden de beneficio", "  -> venta de servicios"))
        sb.AppendLine("  anulado      : " & F.anulado)
        sb.AppendLine("  entidad_id   : " & F.entidad_id)
        sb.AppendLine("  sucursal_id  : " & F.sucursal_id)
        sb.AppendLine("  proveedor_id : " & F.proveedor_id)
        sb.AppendLine()
        Dim Ent As New entidad
        Ent.FillByEntidad(F.entidad_id, Conn)
        sb.AppendLine("Asociado")
        sb.AppendLine("  nombre       : " & Ent.AyN)
        sb.AppendLine("  documento    : " & Ent.tipo_documento & " " & Ent.nro_documento & _
            "  -> codigo ECOM " & ecom_alta.TipoDocEcom(Ent.tipo_documento))
        Dim jur As String = Ent.vJurisdiccionEcom
        sb.AppendLine("  caract. CLIENTE.JURISDICCION : " & If(jur = "", "NO TIENE (se usa la de defecto)", jur))
        sb.AppendLine("  jurisdiccion a informar      : " & JurisdiccionDe(Ent, Conn))
        sb.AppendLine()
        Dim cuotas As Integer = 0
        Dim vence As Date = Nothing
        Dim imp As Decimal = 0
        If DatosCuota(F, Conn, cuotas, vence, imp) Then
            sb.AppendLine("Cuenta corriente")
            sb.AppendLine("  cuotas       : " & cuotas)
            sb.AppendLine("  1er venc.    : " & vence.ToShortDateString)
            sb.AppendLine("  imp. cuota   : " & imp)
        Else
            sb.AppendLine("Cuenta corriente: NO tiene pago en cta cte (pagos cargados: " & If(F.lst_Pago Is Nothing, 0, F.lst_Pago.Count) & ")")
        End If
        sb.AppendLine()
        Dim ExistentesDiag As List(Of ecom_alta) = ecom_alta.FillListByFactura(F.id, Conn)
        If ExistentesDiag.Count > 0 Then
            sb.AppendLine("YA ESTA EN ecom_alta:")
            For Each e As ecom_alta In ExistentesDiag
                sb.AppendLine("  id=" & e.id & " estado=" & e.estado & _
                    " comprobante=" & e.comprobante & " prov=" & e.proveedor & _
                    " venc=" & e.vencimiento.ToShortDateString & " resp=" & e.respuesta)
            Next
            sb.AppendLine()
            sb.AppendLine("Si el estado es ENVIADA no aparece en la grilla salvo que elijas ver todas.")
        Else
            Dim Soloeva = Evaluar(F, Conn, Nothing)
            If Soloeva.Encolada Then
                sb.AppendLine("VEREDICTO: se puede informar. No esta encolada porque la factura se guardo")
                sb.AppendLine("con una version anterior, o por una ventana de facturacion sin enganche.")
            Else
                sb.AppendLine("VEREDICTO: no se encola. Motivo -> " & Soloeva.Motivo)
            End If
        End If

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Evalua la factura y, si corresponde informarla, la encola como PENDIENTE en
    ''' ecom_alta. Punto unico de encolado, lo usan tanto el disparador como el
    ''' encolado masivo. No verifica el parametro USA_ECOM: cada llamador decide
    ''' cuando disparar. Devuelve el resultado, ya con la operacion encolada si pudo
    ''' y con el motivo si no.
    ''' </summary>
    Public Shared Function EncolarDesdeFactura(ByRef Factura As factura, _
                                               ByRef _Conexion As MySqlConnection, _
                                               Optional ByRef _tran As MySqlTransaction = Nothing) As ClsEncoladoResultado
        Dim Res = Evaluar(Factura, _Conexion, _tran)
        If Not Res.Encolada Then Return Res
        Res.Operacion.Insert(_Conexion, _tran)
        Return Res
    End Function

    ''' <summary>
    ''' Evalua si la factura se puede informar a ECOM y arma la operacion PENDIENTE
    ''' sin grabarla. Si no se puede, devuelve el motivo.
    ''' </summary>
    Private Shared Function Evaluar(ByRef Factura As factura, _
                                    ByRef _Conexion As MySqlConnection, _
                                    ByRef _tran As MySqlTransaction) As ClsEncoladoResultado
        Dim Res As New ClsEncoladoResultado
        If Factura Is Nothing OrElse Factura.id = 0 Then
            Res.Motivo = "La factura no esta guardada."
            Return Res
        End If
        If Factura.anulado <> 0 Then
            Res.Motivo = "La factura esta anulada."
            Return Res
        End If
        If Factura.tipo_factura <> "VENTA" AndAlso Factura.tipo_factura <> "ORDEN BENEFICIO" Then
            Res.Motivo = "El comprobante es '" & Factura.tipo_factura & "': a ECOM solo se informan VENTA y ORDEN BENEFICIO."
            Return Res
        End If
        Dim Ent As New entidad
        Ent.FillByEntidad(Factura.entidad_id, _Conexion)
        If Ent.id = 0 Then
            Res.Motivo = "No se encontro la entidad " & Factura.entidad_id & "."
            Return Res
        End If
        Dim tipoDoc As Integer = ecom_alta.TipoDocEcom(Ent.tipo_documento)
        If tipoDoc = 0 Then
            Res.Motivo = "El tipo de documento '" & Ent.tipo_documento & "' no se puede mapear a ECOM (espera DNI, LC o LE)."
            Return Res
        End If
        If Ent.nro_documento = 0 Then
            Res.Motivo = "El asociado no tiene nro de documento cargado."
            Return Res
        End If
        Dim jur As String = JurisdiccionDe(Ent, _Conexion)
        If jur = "" Then
            Res.Motivo = "El asociado no tiene cargada la caracteristica CLIENTE.JURISDICCION y no hay ECOM_JURISDICCION_DEFECTO configurada."
            Return Res
        End If
        Dim cuotas As Integer = 0
        Dim vence As Date = Date.MinValue
        Dim imp As Decimal = 0
        If Not DatosCuota(Factura, _Conexion, cuotas, vence, imp) Then
            Res.Motivo = "La factura no tiene pago en cuenta corriente, asi que no se descuenta por haberes."
            Return Res
        End If
        If imp <= 0 Then
            Res.Motivo = "El importe de la cuota es " & imp & "."
            Return Res
        End If
        Dim esOrden As Boolean = (Factura.tipo_factura = "ORDEN BENEFICIO")
        Dim legajo As String = LegajoProveedor(Factura, esOrden, _Conexion)
        Dim prov As String = Derecha(legajo, 5)
        If prov = "" Then
            Res.Motivo = If(esOrden, "El proveedor de la orden no tiene legajo cargado.", _
                "Falta configurar ECOM_PROVEEDOR_SERVICIOS (legajo a informar en ventas de servicios).")
            Return Res
        End If
        Dim comp As String = ComprobanteDe(Factura.nro_factura)
        If comp = "" Then
            Res.Motivo = "No se pudo sacar el nro de comprobante de '" & Factura.nro_factura & "'."
            Return Res
        End If
        If ecom_alta.Existe(CInt(Ent.nro_documento), comp, prov, _Conexion, _tran) Then
            Res.Motivo = MOTIVO_YA_ENCOLADA
            Return Res
        End If
        Dim Op As New ecom_alta
        Op.factura_id = Factura.id
        Op.proceso_id = Factura.proceso_id
        Op.entidad_id = Factura.entidad_id
        Op.dni = CInt(Ent.nro_documento)
        Op.tipo_doc = tipoDoc
        Op.jurisdiccion = jur
        Op.nya = Truncar(Ent.AyN, 100)
        With Op
            .concepto = FuncUtiles.CerosAIzq(Factura.sucursal_id.ToString, 3, "0", True)
            .proveedor = prov
            .comprobante = comp
            .descripcion = ArmarDescripcion(Factura, esOrden, legajo)
            .nro_cuotas = cuotas
            .vencimiento = vence
            .estado = "PENDIENTE"
            .usuario_id = CType(ClsVariablesSesion.Instancia.Usuario, entidad).id
            Dim entero As Integer = 0
            Dim deci As String = "00"
            ecom_alta.PartirImporte(imp, entero, deci)
            .entero = entero
            .deci = deci
        End With
        Res.Operacion = Op
        Return Res
    End Function

    ''' <summary>
    ''' Arma el concepto que se manda a ECOM. Orden de beneficio: OC + nro de factura
    ''' + guion + legajo del proveedor. Venta de servicios: FC + nro de factura.
    ''' Se corta en 100 caracteres.
    ''' </summary>
    Public Shared Function ArmarDescripcion(ByRef Factura As factura, ByVal esOrden As Boolean, _
                                            ByVal legajo As String) As String
        Dim desc As String
        If esOrden Then
            desc = PREFIJO_ORDEN & Factura.nro_factura & "-" & legajo
        Else
            desc = PREFIJO_SERVICIO & Factura.nro_factura
        End If
        Return Truncar(desc, 100)
    End Function

    ''' <summary>
    ''' Mantiene un encolado no enviado alineado con la factura: refresca el
    ''' comprobante y el concepto, que salen del nro de factura y del legajo del
    ''' proveedor. Devuelve True si la actualizo.
    ''' </summary>
    Public Shared Function ActualizarComprobante(ByRef Op As ecom_alta, ByRef Factura As factura, _
                                                 ByRef _Conexion As MySqlConnection, _
                                                 Optional ByRef _tran As MySqlTransaction = Nothing) As Boolean
        If Op Is Nothing OrElse Op.id = 0 OrElse Factura Is Nothing Then Return False
        ' Una operacion ya enviada no se toca.
        If Op.estado = "ENVIADA" Then Return False
        Dim esOrden As Boolean = (Factura.tipo_factura = "ORDEN BENEFICIO")
        Op.comprobante = ComprobanteDe(Factura.nro_factura)
        Op.descripcion = ArmarDescripcion(Factura, esOrden, LegajoProveedor(Factura, esOrden, _Conexion))
        Return Op.Update(_Conexion, _tran)
    End Function

    ''' <summary>
    ''' Jurisdiccion a informar: la caracteristica CLIENTE.JURISDICCION del asociado;
    ''' si no la tiene o esta fuera del mapeo, la de su primer cliente_asociado, y si
    ''' tampoco, la jurisdiccion de defecto.
    ''' </summary>
    Private Shared Function JurisdiccionDe(ByRef Ent As entidad, ByRef _Conexion As MySqlConnection) As String
        If Not Ent Is Nothing Then
            Dim j As String = ecom_alta.JurisdiccionEcom(Ent.vJurisdiccionEcom)
            If j <> "" Then Return j
            Dim Caracteristicas As List(Of cliente_asociado) = cliente_asociado.FillListByCliente(Ent.id, _Conexion)
            If Not Caracteristicas Is Nothing AndAlso Caracteristicas.Count > 0 Then
                j = ecom_alta.JurisdiccionEcom(Caracteristicas(0).jurisdiccion)
                If j <> "" Then Return j
            End If
        End If
        Return ecom_alta.JurisdiccionEcom(ClsEcomConfig.JurisdiccionDefecto)
    End Function

    ''' <summary>
    ''' A que proveedor se le informa el deposito: en orden de beneficio es el legajo
    ''' del proveedor de la factura. Si no, se informa el proveedor del parametro
    ''' (la propia mutual que presta el servicio). El recorte a 5 caracteres lo hace
    ''' el encolado.
    ''' </summary>
    Private Shared Function LegajoProveedor(ByRef Factura As factura, ByVal esOrden As Boolean, _
                                              ByRef _Conexion As MySqlConnection) As String
        If esOrden AndAlso Factura.proveedor_id > 0 Then
            Dim Prov As New proveedor
            Prov.FillByproveedor(Factura.proveedor_id, _Conexion)
            If Prov.legajo > 0 Then Return Prov.legajo.ToString
        End If
        Return ClsEcomConfig.ProveedorServicios
    End Function

    ''' <summary>
    ''' Lee cuantas cuotas tiene la factura, el vencimiento de la primera y su importe.
    ''' Salen del pago en cuenta corriente.
    ''' </summary>
    Private Shared Function DatosCuota(ByRef Factura As factura, ByRef _Conexion As MySqlConnection, _
                                       ByRef cuotas As Integer, ByRef vencimiento As Date, _
                                       ByRef importeCuota As Decimal) As Boolean
        If Factura.lst_Pago Is Nothing Then Return False
        For Each P As pago In Factura.lst_Pago
            If Not P.PagoCtaCte Is Nothing Then
                If P.PagoCtaCte.cuotas > 0 Then
                    cuotas = P.PagoCtaCte.cuotas
                    vencimiento = P.PagoCtaCte.vencimiento
                    importeCuota = FuncUtiles.PrimerCuota(P.importe, cuotas)
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Saca el nro de comprobante del nro de factura: la parte despues del ultimo
    ''' guion, solo los digitos, y de ellos los ultimos 8.
    ''' </summary>
    Public Shared Function ComprobanteDe(ByVal nroFactura As String) As String
        Dim s As String = If(nroFactura, "").Trim
        Dim partes() As String = s.Split("-"c)
        If partes.Length >= 2 Then s = partes(partes.Length - 1)
        s = New String(s.Where(Function(c) Char.IsDigit(c)).ToArray)
        Return Derecha(s, 8)
    End Function

    Private Shared Function Derecha(ByVal s As String, ByVal largo As Integer) As String
        s = If(s, "")
        If s.Length <= largo Then Return s
        Return s.Substring(s.Length - largo)
    End Function

    Private Shared Function Truncar(ByVal s As String, ByVal largo As Integer) As String
        s = If(s, "").Trim
        If s.Length <= largo Then Return s
        Return s.Substring(0, largo)
    End Function


End Class
