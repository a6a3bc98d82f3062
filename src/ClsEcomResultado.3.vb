' Immutable outcome of one ECOM call: success, message, and whether the service was down.
Imports modEntities

Public Class ClsEcomResultado

    Public ReadOnly Property Exito As Boolean
    Public ReadOnly Property Mensaje As String
    Public ReadOnly Property Caido As Boolean

    Public Sub New(exito As Boolean, mensaje As String)
        Me.New(exito, mensaje, False)
    End Sub

    Public Sub New(exito As Boolean, mensaje As String, caido As Boolean)
        _Exito = exito
        ' A null message becomes an empty string.
        _Mensaje = If(mensaje, "")
        _Caido = caido
    End Sub

End Class
