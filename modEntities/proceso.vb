''' <summary>
''' Proceso del sistema al que se imputan los asientos (facturacion, descuentos, etc.).
''' </summary>
Public Class proceso

    ''' <summary>
    ''' Stays 0 until Insert assigns it the value returned by Insertar.
    ''' </summary>
    Public Property id As Integer
    Public Property tipo As String = ""
    Public Property descripcion As String = ""
    Public Property fecha_operacion As Date
    Public Property observacion As String = ""

    Public Sub New(tipo As String, descripcion As String, fecha_operacion As Date, observacion As String)
        Me.tipo = tipo
        Me.descripcion = descripcion
        ' A Date compared with Nothing is compared with its default value, so an unset date is
        ' replaced by today's date. For example, New proceso("X", "d", Nothing, "") stores
        ' Date.Today.
        Me.fecha_operacion = If(fecha_operacion = Nothing, Date.Today, fecha_operacion)
        Me.observacion = observacion
    End Sub

    Public Sub Insert(conn As MySqlConnection, tran As MySqlTransaction)
        With ClsVariablesSesion.Instancia
            ' Runs inside the caller's connection and transaction. The fecha column takes the
            ' database server's NOW(), while fecha_operacion keeps the constructor's date. The
            ' session's Usuario and Sucursal must already be set, because their ids are read here.
            id = Insertar("INSERT INTO proceso (tipo,descripcion,fecha,fecha_operacion,observacion,usuario_id,sucursal_id) VALUES (?tipo,?descripcion,NOW(),?fecha_operacion,?observacion,?usuario_id,?sucursal_id)",
                          conn, tran, "?tipo", tipo, "?descripcion", descripcion, "?fecha_operacion", fecha_operacion, "?observacion", observacion,
                          "?usuario_id", .Usuario.id, "?sucursal_id", .Sucursal.id)
        End With
    End Sub

End Class
