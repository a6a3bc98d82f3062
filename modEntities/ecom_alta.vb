Imports System.Data
Imports System.Text.RegularExpressions

''' <summary>
''' Operacion encolada para informar a ECOM: una fila por descuento a dar de alta.
''' Estados: PENDIENTE, ENVIADA, ERROR, REBOTADA, MANUAL, EN ARCHIVO.
''' </summary>
Public Class ecom_alta

    ''' <summary>Codigos de tipo de documento de ECOM.</summary>
    Private Shared ReadOnly TIPOS_DOC As New Dictionary(Of String, Integer) From {{"DNI", 1}, {"LC", 2}, {"LE", 3}}

    Public Property id As Integer
    Public Property factura_id As Integer
    Public Property proceso_id As Integer
    Public Property entidad_id As Integer
    Public Property dni As Integer
    Public Property tipo_doc As Integer
    Public Property jurisdiccion As String = ""
    Public Property nya As String = ""
    Public Property concepto As String = ""
    Public Property proveedor As String = ""
    Public Property comprobante As String = ""
    Public Property descripcion As String = ""
    Public Property nro_cuotas As Integer
    Public Property vencimiento As Date
    Public Property entero As Integer
    Public Property deci As String = "00"
    Public Property estado As String = "PENDIENTE"
    Public Property respuesta As String = ""
    Public Property usuario_id As Integer

    ''' <summary>Los estados que todavia se pueden mandar (la misma lista que ClsSumeArchivo.IdsEnviables).</summary>
    Public ReadOnly Property v_EsEnviable As Boolean
        Get
            Return estado = "PENDIENTE" OrElse estado = "ERROR" OrElse estado = "REBOTADA"
        End Get
    End Property

    Public ReadOnly Property v_ImporteCuota As Decimal
        Get
            Return entero + CDec(Val(deci)) / 100D
        End Get
    End Property

    Public ReadOnly Property v_ImporteTotal As Decimal
        Get
            Return v_ImporteCuota * nro_cuotas
        End Get
    End Property

    ''' <summary>Tipo y numero de documento, por ejemplo "DNI 12345678".</summary>
    Public ReadOnly Property v_Documento As String
        Get
            Dim _Tipo = TIPOS_DOC.FirstOrDefault(Function(t) t.Value = tipo_doc).Key
            Return (_Tipo & " " & dni).Trim()
        End Get
    End Property

    ''' <summary>Codigo ECOM del tipo de documento: DNI 1, LC 2, LE 3; 0 si no tiene.</summary>
    Public Shared Function TipoDocEcom(tipoDocumento As String) As Integer
        Dim _Codigo As Integer = 0
        TIPOS_DOC.TryGetValue(If(tipoDocumento, "").Trim().ToUpper(), _Codigo)
        Return _Codigo
    End Function

    ''' <summary>Codigo ECOM de la jurisdiccion: el numero con que empieza el texto, sin ceros
    ''' a la izquierda ("021 - POLICIA" da "21"); "" si no empieza con un numero.</summary>
    Public Shared Function JurisdiccionEcom(texto As String) As String
        Dim m = Regex.Match(If(texto, ""), "^\s*(\d+)")
        If Not m.Success Then Return ""
        Return m.Groups(1).Value.TrimStart("0"c)
    End Function

    ''' <summary>Los vencimientos de ECOM son fin de mes: el ultimo dia del mes de la fecha.</summary>
    Public Shared Function VencimientoEcom(fecha As Date) As Date
        Return New Date(fecha.Year, fecha.Month, Date.DaysInMonth(fecha.Year, fecha.Month))
    End Function

    ''' <summary>Parte el importe en entero y centavos: 1234.5 da 1234 y "50".</summary>
    Public Shared Sub PartirImporte(importe As Decimal, ByRef entero As Integer, ByRef deci As String)
        Dim _Centavos = CLng(Math.Round(importe * 100D, 0, MidpointRounding.AwayFromZero))
        entero = CInt(_Centavos \ 100)
        deci = (_Centavos Mod 100).ToString("00")
    End Sub

    Public Sub FillByecom_alta(ecomAltaId As Integer, conn As MySqlConnection)
        Dim dt = Tabla("SELECT * FROM ecom_alta WHERE id=?id", conn, Nothing, "?id", ecomAltaId)
        If dt.Rows.Count > 0 Then Cargar(dt.Rows(0))
    End Sub

    Public Shared Function FillListByFactura(facturaId As Integer, conn As MySqlConnection) As List(Of ecom_alta)
        Return Lista(Tabla("SELECT * FROM ecom_alta WHERE factura_id=?factura_id ORDER BY id", conn, Nothing, "?factura_id", facturaId))
    End Function

    ''' <summary>
    ''' Las operaciones a mostrar en la cola, por vencimiento (una fecha sin cargar no limita) y
    ''' jurisdiccion ("" son todas). Por defecto todas menos ENVIADA y MANUAL; soloConError trae
    ''' ERROR y REBOTADA; incluirEnviadas trae todos los estados.
    ''' </summary>
    Public Shared Function FillListAEnviar(conn As MySqlConnection, desde As Date, hasta As Date, jurisdiccion As String, soloConError As Boolean, incluirEnviadas As Boolean) As List(Of ecom_alta)
        Dim sql As String = "SELECT * FROM ecom_alta WHERE 1=1"
        If desde <> Nothing Then sql &= " AND vencimiento>=?desde"
        If hasta <> Nothing Then sql &= " AND vencimiento<=?hasta"
        If jurisdiccion <> "" Then sql &= " AND jurisdiccion=?jurisdiccion"
        If soloConError Then
            sql &= " AND estado IN ('ERROR','REBOTADA')"
        ElseIf Not incluirEnviadas Then
            sql &= " AND estado NOT IN ('ENVIADA','MANUAL')"
        End If
        sql &= " ORDER BY vencimiento, id"
        Return Lista(Tabla(sql, conn, Nothing, "?desde", desde, "?hasta", hasta, "?jurisdiccion", jurisdiccion))
    End Function

    ''' <summary>
    ''' Facturas con pago en cuenta corriente cuyo primer vencimiento cae en el rango y que no
    ''' tienen operacion en ecom_alta.
    ''' </summary>
    Public Shared Function IdsFacturasSinInformar(desde As Date, hasta As Date, conn As MySqlConnection) As List(Of Integer)
        Dim dt = Tabla("SELECT DISTINCT f.id FROM factura f JOIN pago p ON p.factura_id=f.id JOIN pago_cta_cte c ON c.pago_id=p.id" &
                       " WHERE c.vencimiento BETWEEN ?desde AND ?hasta AND NOT EXISTS (SELECT 1 FROM ecom_alta e WHERE e.factura_id=f.id) ORDER BY f.id",
                       conn, Nothing, "?desde", desde.Date, "?hasta", hasta.Date)
        Return (From r In dt.Rows.Cast(Of DataRow) Select CInt(r("id"))).ToList
    End Function

    Public Shared Function Existe(dni As Integer, comprobante As String, proveedor As String, conn As MySqlConnection, Optional tran As MySqlTransaction = Nothing) As Boolean
        Return Tabla("SELECT id FROM ecom_alta WHERE dni=?dni AND comprobante=?comprobante AND proveedor=?proveedor", conn, tran,
                     "?dni", dni, "?comprobante", comprobante, "?proveedor", proveedor).Rows.Count > 0
    End Function

    Public Sub Insert(conn As MySqlConnection, Optional tran As MySqlTransaction = Nothing)
        id = Insertar("INSERT INTO ecom_alta (" & COLUMNAS & ") VALUES (" & String.Join(",", COLUMNAS.Split(","c).Select(Function(c) "?" & c)) & ")", conn, tran, Valores())
    End Sub

    Public Function Update(conn As MySqlConnection, Optional tran As MySqlTransaction = Nothing) As Boolean
        Dim pares = Valores().Concat({"?id", CObj(id)}).ToArray
        Return Ejecutar("UPDATE ecom_alta SET " & String.Join(",", COLUMNAS.Split(","c).Select(Function(c) c & "=?" & c)) & " WHERE id=?id", conn, tran, pares) > 0
    End Function

    ''' <summary>Deja registrado el resultado de un envio (o de un cambio manual) en la fila y en el objeto.</summary>
    Public Sub RegistrarResultado(estado As String, respuesta As String, conn As MySqlConnection, Optional tran As MySqlTransaction = Nothing)
        Ejecutar("UPDATE ecom_alta SET estado=?estado, respuesta=?respuesta, fecha_resultado=NOW() WHERE id=?id", conn, tran,
                 "?estado", estado, "?respuesta", If(respuesta, ""), "?id", id)
        Me.estado = estado
        Me.respuesta = If(respuesta, "")
    End Sub

    Private Const COLUMNAS As String = "factura_id,proceso_id,entidad_id,dni,tipo_doc,jurisdiccion,nya,concepto,proveedor,comprobante,descripcion,nro_cuotas,vencimiento,entero,deci,estado,respuesta,usuario_id"

    Private Function Valores() As Object()
        Return {"?factura_id", factura_id, "?proceso_id", proceso_id, "?entidad_id", entidad_id, "?dni", dni, "?tipo_doc", tipo_doc,
                "?jurisdiccion", jurisdiccion, "?nya", nya, "?concepto", concepto, "?proveedor", proveedor, "?comprobante", comprobante,
                "?descripcion", descripcion, "?nro_cuotas", nro_cuotas, "?vencimiento", vencimiento.Date, "?entero", entero, "?deci", deci,
                "?estado", estado, "?respuesta", respuesta, "?usuario_id", usuario_id}
    End Function

    Private Shared Function Lista(dt As DataTable) As List(Of ecom_alta)
        Return (From r In dt.Rows.Cast(Of DataRow) Select Nuevo(r)).ToList
    End Function

    Private Shared Function Nuevo(r As DataRow) As ecom_alta
        Dim op As New ecom_alta
        op.Cargar(r)
        Return op
    End Function

    Private Sub Cargar(r As DataRow)
        id = Ent(r, "id")
        factura_id = Ent(r, "factura_id")
        proceso_id = Ent(r, "proceso_id")
        entidad_id = Ent(r, "entidad_id")
        dni = Ent(r, "dni")
        tipo_doc = Ent(r, "tipo_doc")
        jurisdiccion = Txt(r, "jurisdiccion")
        nya = Txt(r, "nya")
        concepto = Txt(r, "concepto")
        proveedor = Txt(r, "proveedor")
        comprobante = Txt(r, "comprobante")
        descripcion = Txt(r, "descripcion")
        nro_cuotas = Ent(r, "nro_cuotas")
        vencimiento = Fecha(r, "vencimiento")
        entero = Ent(r, "entero")
        deci = Txt(r, "deci")
        estado = Txt(r, "estado")
        respuesta = Txt(r, "respuesta")
        usuario_id = Ent(r, "usuario_id")
    End Sub

End Class
