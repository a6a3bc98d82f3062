''' <summary>
''' Enumerados y listas de referencia del sistema (cuentas, formas de pago, monedas),
''' leidas de la base la primera vez que se piden.
''' </summary>
Public Class ClsEnumerados

    Public Enum Acceso
        Todos = 0
        SoloGrupoAdministrador = 1
    End Enum

    ''' <summary>
    ''' Created on the first read of Instancia and never replaced, so every cached list below lives
    ''' as long as the process.
    ''' </summary>
    Private Shared _Instancia As ClsEnumerados

    Public Shared ReadOnly Property Instancia As ClsEnumerados
        Get
            If _Instancia Is Nothing Then _Instancia = New ClsEnumerados
            Return _Instancia
        End Get
    End Property

    Private _Cuentas As List(Of cuenta)
    Private _Formas_Pago As List(Of forma_pago)
    Private _lst_Moneda As List(Of moneda)

    Public ReadOnly Property Cuentas As List(Of cuenta)
        Get
            ' The table is read only on the first access; rows added or changed later are not seen
            ' through this instance.
            If _Cuentas Is Nothing Then
                ' Runs with no transaction on the session connection; a NULL madre_id reads as 0
                ' through Ent.
                _Cuentas = (From r In Tabla("SELECT id, nombre, madre_id FROM cuenta ORDER BY id", Conn, Nothing).Rows.Cast(Of Data.DataRow)
                            Select New cuenta With {.id = Ent(r, "id"), .nombre = Txt(r, "nombre"), .madre_id = Ent(r, "madre_id")}).ToList
            End If
            ' The same list object is returned on every call, so a caller that modifies it changes
            ' what every later caller gets.
            Return _Cuentas
        End Get
    End Property

    Public ReadOnly Property Formas_Pago As List(Of forma_pago)
        Get
            ' Same load-once rule as Cuentas; a NULL cuenta_id reads as 0.
            If _Formas_Pago Is Nothing Then
                _Formas_Pago = (From r In Tabla("SELECT id, tipo, cuenta_id FROM forma_pago ORDER BY id", Conn, Nothing).Rows.Cast(Of Data.DataRow)
                                Select New forma_pago With {.id = Ent(r, "id"), .tipo = Txt(r, "tipo"), .cuenta_id = Ent(r, "cuenta_id")}).ToList
            End If
            Return _Formas_Pago
        End Get
    End Property

    Public ReadOnly Property lst_Moneda As List(Of moneda)
        Get
            If _lst_Moneda Is Nothing Then
                _lst_Moneda = (From r In Tabla("SELECT id, nombre FROM moneda ORDER BY id", Conn, Nothing).Rows.Cast(Of Data.DataRow)
                               Select New moneda With {.id = Ent(r, "id"), .nombre = Txt(r, "nombre")}).ToList
            End If
            ' Also one shared cached list, read once in id order.
            Return _lst_Moneda
        End Get
    End Property

    ''' <summary>
    ''' Goes through ClsVariablesSesion.Instancia, so reading any of these lists before Iniciar has
    ''' run throws "La sesion no esta iniciada.".
    ''' </summary>
    Private Shared Function Conn() As MySqlConnection
        Return ClsVariablesSesion.Instancia.getConn
    End Function

End Class

Public Class cuenta
    Public Property id As Integer
    Public Property nombre As String = ""
    Public Property madre_id As Integer
End Class

Public Class forma_pago
    Public Property id As Integer
    Public Property tipo As String = ""
    Public Property cuenta_id As Integer
End Class

Public Class moneda
    Public Property id As Integer
    Public Property nombre As String = ""
End Class
