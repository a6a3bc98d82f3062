Imports modEntities

''' <summary>
''' Resultado de evaluar una factura para informarla a ECOM. Si la factura corresponde,
''' Operacion trae la ecom_alta ya armada y lista para insertar; si no corresponde,
''' Motivo explica por que.
''' </summary>
Public Class ClsEncoladoResultado

    Public Property Operacion As ecom_alta
    Public Property Motivo As String = ""

    Public ReadOnly Property Encolada As Boolean
        Get
            ' A result is queueable exactly when Operacion is set. Motivo can be empty even when
            ' it is not.
            Return Operacion IsNot Nothing
        End Get
    End Property

End Class
