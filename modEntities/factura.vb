Imports System.Data

''' <summary>
''' Comprobante de venta u orden de beneficio, con sus pagos.
''' </summary>
Public Class factura

    Public Property id As Integer
    Public Property nro_factura As String = ""
    Public Property tipo_factura As String = ""
    Public Property anulado As Integer
    Public Property entidad_id As Integer
    Public Property sucursal_id As Integer
    Public Property proveedor_id As Integer
    Public Property proceso_id As Integer
    ''' <summary>
    ''' Replaced at each load, so calling FillByfactura twice does not pile up pagos.
    ''' </summary>
    Public Property lst_Pago As New List(Of pago)

    Public Sub FillByfactura(facturaId As Integer, conn As MySqlConnection)
        Dim dt = Tabla("SELECT * FROM factura WHERE id=?id", conn, Nothing, "?id", facturaId)
        ' A missing factura leaves all fields, including previous pagos, untouched.
        If dt.Rows.Count = 0 Then Exit Sub
        Dim r = dt.Rows(0)
        id = Ent(r, "id")
        nro_factura = Txt(r, "nro_factura")
        tipo_factura = Txt(r, "tipo_factura")
        anulado = Ent(r, "anulado")
        entidad_id = Ent(r, "entidad_id")
        sucursal_id = Ent(r, "sucursal_id")
        proveedor_id = Ent(r, "proveedor_id")
        proceso_id = Ent(r, "proceso_id")
        lst_Pago = New List(Of pago)
        ' The LEFT JOIN keeps payments that have no pago_cta_cte row; a payment with several such
        ' rows appears once for each.
        For Each p As DataRow In Tabla("SELECT p.id, p.importe, c.cuotas, c.vencimiento FROM pago p LEFT JOIN pago_cta_cte c ON c.pago_id=p.id WHERE p.factura_id=?id ORDER BY p.id", conn, Nothing, "?id", id).Rows
            Dim _Pago As New pago With {.id = Ent(p, "id"), .importe = Dec(p, "importe")}
            ' A NULL cuotas marks a payment without a current-account part, so PagoCtaCte stays
            ' Nothing for it.
            If Not IsDBNull(p("cuotas")) Then _Pago.PagoCtaCte = New pago_cta_cte With {.cuotas = Ent(p, "cuotas"), .vencimiento = Fecha(p, "vencimiento")}
            lst_Pago.Add(_Pago)
        Next
    End Sub

End Class

Public Class pago
    Public Property id As Integer
    Public Property importe As Decimal
    ''' <summary>Nothing cuando el pago no es en cuenta corriente.</summary>
    Public Property PagoCtaCte As pago_cta_cte
End Class

Public Class pago_cta_cte
    Public Property cuotas As Integer
    Public Property vencimiento As Date
End Class
