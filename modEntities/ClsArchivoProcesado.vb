''' <summary>
''' Archivo externo procesado por el sistema (origen, tipo y nombre) y sus lineas,
''' registrados contra el proceso que generaron.
''' </summary>
Public Class ClsArchivoProcesado

    Public Property origen As String = ""
    Public Property tipo As String = ""
    Public Property archivo As String = ""
    Public Property id As Integer
    ''' <summary>
    ''' Filled only by AgregarLinea and written out only by Registrar; nothing in this class reads
    ''' lines back from the database.
    ''' </summary>
    Private ReadOnly Property Lineas As New List(Of Linea)

    Private Class Linea
        Public Property cliente_id As Integer
        Public Property correcto As Boolean
        Public Property importe As Decimal
        Public Property mensaje As String = ""
        Public Property datos As String = ""
    End Class

    ''' <summary>
    ''' Only the file name part of ruta is kept, so a ruta of "C:\in\abc.txt" stores "abc.txt"; the
    ''' file itself is never opened here.
    ''' </summary>
    Public Shared Function Leer(origen As String, tipo As String, ruta As String) As ClsArchivoProcesado
        Return New ClsArchivoProcesado With {.origen = origen, .tipo = tipo, .archivo = IO.Path.GetFileName(ruta)}
    End Function

    Public Sub AgregarLinea(cliente_id As Integer, correcto As Boolean, importe As Decimal, mensaje As String, datos As String)
        ' A Nothing mensaje or datos is stored as "", so those columns are sent as empty text
        ' rather than NULL.
        Lineas.Add(New Linea With {.cliente_id = cliente_id, .correcto = correcto, .importe = importe, .mensaje = If(mensaje, ""), .datos = If(datos, "")})
    End Sub

    Public Sub Registrar(procesoId As Integer, conn As MySqlConnection, tran As MySqlTransaction)
        ' The header goes first because every line row needs its generated id; both inserts run in
        ' the caller's transaction, and calling Registrar again inserts a second header with
        ' copies of all lines.
        id = Insertar("INSERT INTO archivo_procesado (proceso_id,origen,tipo,archivo,fecha) VALUES (?proceso_id,?origen,?tipo,?archivo,NOW())",
                      conn, tran, "?proceso_id", procesoId, "?origen", origen, "?tipo", tipo, "?archivo", archivo)
        ' With no lines added, only the header row is written.
        For Each l In Lineas
            Ejecutar("INSERT INTO archivo_procesado_linea (archivo_procesado_id,cliente_id,correcto,importe,mensaje,datos) VALUES (?archivo_id,?cliente_id,?correcto,?importe,?mensaje,?datos)",
                     conn, tran, "?archivo_id", id, "?cliente_id", l.cliente_id, "?correcto", l.correcto, "?importe", l.importe, "?mensaje", l.mensaje, "?datos", l.datos)
        Next
    End Sub

End Class
