Imports System.Data

''' <summary>
''' Linea del libro diario: un movimiento al debe o al haber de una cuenta, de una entidad,
''' con su comprobante, cuota y vencimiento.
''' </summary>
Public Class libro_diario

    Public Property id As Integer
    Public Property proceso_id As Integer
    Public Property cuenta_id As Integer
    Public Property debe As Decimal
    Public Property haber As Decimal
    Public Property entidad_id As Integer
    Public Property vencimiento As Date
    Public Property comprobante As String = ""
    Public Property cuota As Integer
    Public Property cuotas As Integer
    Public Property moneda_id As Integer
    Public Property sucursal_id As Integer
    Public Property conciliado As Boolean

    ''' <summary>Saldo de la linea: debe - haber.</summary>
    Public ReadOnly Property v_Importe As Decimal
        Get
            Return debe - haber
        End Get
    End Property

    ''' <summary>
    ''' Saldos abiertos del cliente al dia indicado en las cuentas dadas (ids separados por coma):
    ''' una linea por cuenta, comprobante y cuota, con lo que vence hasta la fecha.
    ''' </summary>
    Public Shared Function FillSaldosClienteAlFechaCuentas(cli As cliente, fecha As Date, cuentas As String, orden As String) As List(Of libro_diario)
        Dim pares As New List(Of Object) From {"?entidad_id", cli.entidad_id, "?fecha", fecha.Date}
        Dim ids = cuentas.Split(","c).Select(Function(c) CInt(c)).ToList
        For i As Integer = 0 To ids.Count - 1
            pares.Add("?c" & i)
            pares.Add(ids(i))
        Next
        Dim sql = "SELECT l.cuenta_id, l.entidad_id, l.comprobante, l.cuota, MAX(l.cuotas) AS cuotas, MIN(l.vencimiento) AS vencimiento, MIN(l.moneda_id) AS moneda_id," &
                  " MIN(l.sucursal_id) AS sucursal_id, MIN(l.conciliado) AS conciliado, SUM(l.debe) AS debe, SUM(l.haber) AS haber" &
                  " FROM libro_diario l WHERE l.entidad_id=?entidad_id AND l.vencimiento<=?fecha" &
                  " AND l.cuenta_id IN (" & String.Join(",", Enumerable.Range(0, ids.Count).Select(Function(i) "?c" & i)) & ")" &
                  " GROUP BY l.cuenta_id, l.entidad_id, l.comprobante, l.cuota HAVING SUM(l.debe)<>SUM(l.haber) ORDER BY " & orden
        Return (From r In Tabla(sql, ClsVariablesSesion.Instancia.getConn, Nothing, pares.ToArray).Rows.Cast(Of DataRow)
                Select New libro_diario With {
                    .cuenta_id = Ent(r, "cuenta_id"), .entidad_id = Ent(r, "entidad_id"), .comprobante = Txt(r, "comprobante"),
                    .cuota = Ent(r, "cuota"), .cuotas = Ent(r, "cuotas"), .vencimiento = ClsDatos.Fecha(r, "vencimiento"),
                    .moneda_id = Ent(r, "moneda_id"), .sucursal_id = Ent(r, "sucursal_id"), .conciliado = Ent(r, "conciliado") <> 0,
                    .debe = Dec(r, "debe"), .haber = Dec(r, "haber")}).ToList
    End Function

    ''' <summary>Graba las lineas del asiento en la transaccion de quien llama.</summary>
    Public Shared Sub AsientoContable(lineas As List(Of libro_diario), conn As MySqlConnection, tran As MySqlTransaction)
        For Each l In lineas
            l.id = Insertar("INSERT INTO libro_diario (proceso_id,cuenta_id,debe,haber,entidad_id,vencimiento,comprobante,cuota,cuotas,moneda_id,sucursal_id,conciliado)" &
                            " VALUES (?proceso_id,?cuenta_id,?debe,?haber,?entidad_id,?vencimiento,?comprobante,?cuota,?cuotas,?moneda_id,?sucursal_id,?conciliado)",
                            conn, tran, "?proceso_id", l.proceso_id, "?cuenta_id", l.cuenta_id, "?debe", l.debe, "?haber", l.haber,
                            "?entidad_id", l.entidad_id, "?vencimiento", l.vencimiento, "?comprobante", l.comprobante, "?cuota", l.cuota,
                            "?cuotas", l.cuotas, "?moneda_id", l.moneda_id, "?sucursal_id", l.sucursal_id, "?conciliado", l.conciliado)
        Next
    End Sub

End Class
