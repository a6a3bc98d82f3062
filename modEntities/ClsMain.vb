''' <summary>
''' Base de las clases de negocio: la conexion de la sesion y una transaccion sobre ella.
''' </summary>
Public Class ClsMain

    Private _trn As MySqlTransaction

    Public Function getConn() As MySqlConnection
        Return ClsVariablesSesion.Instancia.getConn
    End Function

    Public Sub IniciarTrn()
        _trn = getConn.BeginTransaction()
    End Sub

    Public Function gettrn() As MySqlTransaction
        Return _trn
    End Function

    ''' <summary>Ultimo dia del mes en curso.</summary>
    Public Function LastDay() As Date
        Return New Date(Date.Today.Year, Date.Today.Month, Date.DaysInMonth(Date.Today.Year, Date.Today.Month))
    End Function

End Class
