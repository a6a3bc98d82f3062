''' <summary>
''' Tabla de parametros del sistema. Un parametro que todavia no existe se crea con su
''' valor por defecto la primera vez que se lee. El acceso se registra, no se controla aca.
''' </summary>
Public Class parametro

    Public Shared Function GetValor(nombre As String, defecto As String, descripcion As String, Optional acceso As ClsEnumerados.Acceso = ClsEnumerados.Acceso.Todos, Optional grupo As String = "") As String
        Dim dt = Tabla("SELECT valor FROM parametro WHERE nombre=?nombre", ClsVariablesSesion.Instancia.getConn, Nothing, "?nombre", nombre)
        If dt.Rows.Count > 0 Then Return Txt(dt.Rows(0), "valor")
        SetValor(nombre, defecto, descripcion, 0, acceso, grupo)
        Return defecto
    End Function

    Public Shared Sub SetValor(nombre As String, valor As String, descripcion As String, sucursal_id As Integer, acceso As ClsEnumerados.Acceso, grupo As String)
        Ejecutar("INSERT INTO parametro (nombre,valor,descripcion,sucursal_id,acceso,grupo) VALUES (?nombre,?valor,?descripcion,?sucursal_id,?acceso,?grupo)" &
                 " ON DUPLICATE KEY UPDATE valor=?valor, descripcion=?descripcion, sucursal_id=?sucursal_id, acceso=?acceso, grupo=?grupo",
                 ClsVariablesSesion.Instancia.getConn, Nothing,
                 "?nombre", nombre, "?valor", If(valor, ""), "?descripcion", descripcion, "?sucursal_id", sucursal_id, "?acceso", CInt(acceso), "?grupo", If(grupo, ""))
    End Sub

End Class
