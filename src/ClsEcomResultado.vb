''' <summary>
''' Resultado de una operación (alta o baja) ejecutada contra ECOM.
''' Incluye si ECOM estaba caído para poder reintentar la operación más tarde.
''' </summary>
Public Class ClsEcomResultado
    Public Sub New(Exito As Boolean, Mensaje As String, Optional ServicioCaido As Boolean = False)
        Me.Exito = Exito
        Me.Mensaje = Mensaje
        Me.ServicioCaido = ServicioCaido
    End Sub

    'True si la operación salió bien en el sistema, y False si la operación fue rechazada o si salió un error
    Public Property Exito As Boolean
    'Mensaje legible con el detalle del resultado
    Public Property Mensaje As String
    'True si el fallo se debe a una falta de disponibilidad del sistema. En este caso se debería reintentar la carga
    Public Property ServicioCaido As Boolean
End Class
