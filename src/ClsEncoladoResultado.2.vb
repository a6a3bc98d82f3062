Imports modEntities

''' <summary>Resultado de un intento de encolado: o la operacion encolada, o el motivo por el que no se encolo.</summary>
Public Class ClsEncoladoResultado
    Public Property Operacion As ecom_alta
    Public Property Motivo As String = ""

    Public ReadOnly Property Encolada As Boolean
        Get
            Return Not Operacion Is Nothing
        End Get
    End Property
End Class
