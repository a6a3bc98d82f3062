Imports System.Net
Imports System.Net.Sockets

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Lo comun de las pruebas: la sesion armada como la arma Program (conexion, usuario 2 y
''' sucursal 1 de db/schema.sql) sobre la base de pruebas que levanta test.sh, vaciada antes de
''' cada prueba, datos de ejemplo y el stand-in del portal de ECOM en un puerto libre.
''' </summary>
Public MustInherit Class Base
    Implements IDisposable

    Public Shared ReadOnly Property CadenaConexion As String =
        If(Environment.GetEnvironmentVariable("MODECOM_TEST_DB"), "Server=127.0.0.1;Port=3308;Database=modecom;Uid=modecom;Pwd=modecom;CharSet=utf8mb4;SslMode=None")

    Private _Portal As EcomPortal.Portal

    Protected Sub New()
        ClsVariablesSesion.Iniciar(CadenaConexion, 2, 1)
        For Each t In {"ecom_alta", "ecom_sume_linea", "factura", "pago", "pago_cta_cte", "parametro", "log", "proceso", "libro_diario",
                       "archivo_procesado", "archivo_procesado_linea", "cliente", "cliente_asociado", "proveedor", "entidad_caracteristica"}
            Sql("TRUNCATE TABLE " & t)
        Next
        Sql("DELETE FROM entidad WHERE id > 2")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _Portal IsNot Nothing Then _Portal.Detener()
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            f.Dispose()
        Next
    End Sub

    Protected Shared Function Conn() As MySqlConnection
        Return ClsVariablesSesion.Instancia.getConn
    End Function

    ''' <summary>Ejecuta SQL con parametros ?p0, ?p1... y devuelve el primer valor.</summary>
    Protected Shared Function Sql(texto As String, ParamArray valores() As Object) As Object
        Using cmd As New MySqlCommand(texto, Conn)
            For i = 0 To valores.Length - 1
                cmd.Parameters.AddWithValue("?p" & i, valores(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Un asociado (entidad + cliente) con su jurisdiccion; devuelve el id de la entidad.</summary>
    Protected Shared Function Asociado(dni As Long, Optional jurisdiccion As String = "21 - POLICIA DEL CHACO", Optional tipoDoc As String = "DNI",
                                       Optional apellido As String = "GOMEZ", Optional sexo As String = "M", Optional cuil As String = Nothing) As Integer
        Sql("INSERT INTO entidad (apellido,nombre,tipo_documento,nro_documento,sexo,cuil) VALUES (?p0,'JUAN',?p1,?p2,?p3,?p4)", apellido, tipoDoc, dni, sexo, cuil)
        Dim id = CInt(Sql("SELECT LAST_INSERT_ID()"))
        Sql("INSERT INTO cliente (entidad_id) VALUES (?p0)", id)
        If jurisdiccion <> "" Then Sql("INSERT INTO entidad_caracteristica (entidad_id,caracteristica,valor) VALUES (?p0,'CLIENTE.JURISDICCION',?p1)", id, jurisdiccion)
        Return id
    End Function

    ''' <summary>Una factura guardada con un pago en cuenta corriente; devuelve su id.</summary>
    Protected Shared Function Factura(entidadId As Integer, Optional tipo As String = "ORDEN BENEFICIO", Optional importe As Decimal = 3000D,
                                      Optional cuotas As Integer = 3, Optional vencimiento As Date = Nothing, Optional proveedorId As Integer = 0,
                                      Optional nro As String = "001-00003285", Optional anulado As Integer = 0) As Integer
        Sql("INSERT INTO factura (nro_factura,tipo_factura,anulado,entidad_id,sucursal_id,proveedor_id) VALUES (?p0,?p1,?p2,?p3,1,?p4)", nro, tipo, anulado, entidadId, proveedorId)
        Dim id = CInt(Sql("SELECT LAST_INSERT_ID()"))
        Sql("INSERT INTO pago (factura_id,importe) VALUES (?p0,?p1)", id, importe)
        If cuotas > 0 Then Sql("INSERT INTO pago_cta_cte (pago_id,cuotas,vencimiento) VALUES (LAST_INSERT_ID(),?p0,?p1)", cuotas, If(vencimiento = Nothing, Date.Today.AddDays(20), vencimiento))
        Return id
    End Function

    Protected Shared Function CargarFactura(id As Integer) As factura
        Dim f As New factura
        f.FillByfactura(id, Conn)
        Return f
    End Function

    Protected Shared Function Operacion(id As Integer) As ecom_alta
        Dim op As New ecom_alta
        op.FillByecom_alta(id, Conn)
        Return op
    End Function

    ''' <summary>Una operacion encolada a mano, como la dejaria la facturacion.</summary>
    Protected Shared Function Encolada(dni As Integer, comprobante As String, Optional cuota As Decimal = 1000D, Optional cuotas As Integer = 3,
                                       Optional jurisdiccion As String = "21", Optional estado As String = "PENDIENTE", Optional entidadId As Integer = 0,
                                       Optional descripcion As String = "FC001-1") As ecom_alta
        Dim op As New ecom_alta With {.dni = dni, .tipo_doc = 1, .jurisdiccion = jurisdiccion, .nya = "AGENTE " & dni, .concepto = "001", .proveedor = "1234",
                                      .comprobante = comprobante, .descripcion = descripcion, .nro_cuotas = cuotas, .entidad_id = entidadId,
                                      .vencimiento = ecom_alta.VencimientoEcom(Date.Today.AddMonths(1)), .estado = estado, .usuario_id = 2}
        ecom_alta.PartirImporte(cuota, op.entero, op.deci)
        op.Insert(Conn)
        Return op
    End Function

    ''' <summary>Levanta el stand-in del portal en un puerto libre y deja la configuracion de ECOM apuntando a el.</summary>
    Protected Function Portal() As EcomPortal.Portal
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim puerto = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        _Portal = New EcomPortal.Portal(puerto, "OPERADOR", "CLAVE", "92", IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "agentes.txt"))
        _Portal.Iniciar()
        ClsEcomConfig.Guardar(_Portal.Url, "92", "21", "OPERADOR", "CLAVE", "1234")
        ClsEcomConfig.SetUsaEcom(True)
        Return _Portal
    End Function

    ''' <summary>Una orden al stand-in (/control?... u /control/operaciones).</summary>
    Protected Function ControlPortal(ruta As String) As String
        Using wc As New WebClient
            Return wc.DownloadString(_Portal.Url & ruta)
        End Using
    End Function

    Protected Shared Function Cliente() As ClsEcomWeb
        Return ClsEcomConfig.CrearCliente(False)
    End Function

End Class
