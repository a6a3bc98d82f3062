Imports System.Data

''' <summary>
''' Acceso comun a la base para las entidades: arma el comando con sus parametros
''' (pares nombre, valor) y devuelve las filas en una tabla, con el lector ya cerrado.
''' </summary>
Friend Module ClsDatos

    Friend Function Comando(sql As String, conn As MySqlConnection, tran As MySqlTransaction, pares() As Object) As MySqlCommand
        Dim cmd As New MySqlCommand(sql, conn, tran)
        For i As Integer = 0 To pares.Length - 2 Step 2
            cmd.Parameters.AddWithValue(CStr(pares(i)), If(pares(i + 1), DBNull.Value))
        Next
        Return cmd
    End Function

    Friend Function Tabla(sql As String, conn As MySqlConnection, tran As MySqlTransaction, ParamArray pares() As Object) As DataTable
        Dim dt As New DataTable
        Using cmd = Comando(sql, conn, tran, pares), da As New MySqlDataAdapter(cmd)
            da.Fill(dt)
        End Using
        Return dt
    End Function

    Friend Function Ejecutar(sql As String, conn As MySqlConnection, tran As MySqlTransaction, ParamArray pares() As Object) As Integer
        Using cmd = Comando(sql, conn, tran, pares)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>Ejecuta un INSERT y devuelve el id generado.</summary>
    Friend Function Insertar(sql As String, conn As MySqlConnection, tran As MySqlTransaction, ParamArray pares() As Object) As Integer
        Using cmd = Comando(sql, conn, tran, pares)
            cmd.ExecuteNonQuery()
            Return CInt(cmd.LastInsertedId)
        End Using
    End Function

    Friend Function Txt(r As DataRow, col As String) As String
        Return If(IsDBNull(r(col)), "", CStr(r(col)))
    End Function

    Friend Function Ent(r As DataRow, col As String) As Integer
        Return If(IsDBNull(r(col)), 0, CInt(r(col)))
    End Function

    Friend Function Dec(r As DataRow, col As String) As Decimal
        Return If(IsDBNull(r(col)), 0D, CDec(r(col)))
    End Function

    Friend Function Fecha(r As DataRow, col As String) As Date
        Return If(IsDBNull(r(col)), Nothing, CDate(r(col)))
    End Function

End Module
