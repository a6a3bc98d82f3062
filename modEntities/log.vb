''' <summary>Registro de sucesos del sistema.</summary>
Public Class log

    Public Property tipo As String
    Public Property tabla As String
    Public Property descripcion As String

    Public Sub New(tipo As String, tabla As String, descripcion As String)
        Me.tipo = tipo
        Me.tabla = tabla
        Me.descripcion = descripcion
    End Sub

    Public Sub Insert(conn As MySqlConnection)
        ' The user id comes from the session, so Insert throws before Iniciar; the date is taken
        ' from the database by NOW().
        Ejecutar("INSERT INTO log (fecha,usuario_id,tipo,tabla,descripcion) VALUES (NOW(),?usuario_id,?tipo,?tabla,?descripcion)", conn, Nothing,
                 "?usuario_id", ClsVariablesSesion.Instancia.Usuario.id, "?tipo", tipo, "?tabla", tabla, "?descripcion", descripcion)
    End Sub

End Class
