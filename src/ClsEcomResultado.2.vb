''' <summary>
''' Resultado de una operacion contra el servicio de ECOM: qué pasó, con qué mensaje.
''' Uso: basado en resultado — el método nunca tira, siempre devuelve lo que pasó.
''' </summary>
Public Class ClsEcomResultado

    Public ReadOnly Property Exito As Boolean
    Public ReadOnly Property Mensaje As String

    ''' <summary>
    ''' True cuando el numero no levanta: problema del servicio (caído o tarda mucho),
    ''' no de la operacion individual. El envio se debe cortar.
    ''' </summary>
    Public ReadOnly Property Caido As Boolean

    ''' <summary>
    ''' This form means the service answered, so Caido stays False.
    ''' </summary>
    Public Sub New(exito As Boolean, mensaje As String)
        Me.New(exito, mensaje, False)
    End Sub

    Public Sub New(exito As Boolean, mensaje As String, caido As Boolean)
        _Exito = exito
        ' Mensaje is never Nothing, so callers can concatenate or compare it without a null check.
        _Mensaje = If(mensaje Is Nothing, "", mensaje)
        _Caido = caido
    End Sub

End Class
