Public Class ClsEcomCupo
    Public Sub New()

    End Sub

    Public Sub New(Agente As Integer, CupoTotal As Decimal, SubTotal As Decimal, Disponible As Decimal)
        Me.Agente = Agente
        Me.CupoTotal = CupoTotal
        Me.CupoDisponible = Disponible
        Me.SubtotalUsado = SubTotal
    End Sub

    Public ReadOnly Property Disponible As Decimal
        Get
            Return CupoDisponible
        End Get
    End Property

#Region "Campos"
    'El agente para quien se hace el cupo
    Public Property Agente As Integer
    Public Property CupoTotal As Decimal
    Public Property CupoDisponible As Decimal
    Public Property PorcentajeDisponible As Decimal
    ' Campos nombrados así por consistencia con las capturas de ECOM
    Public Property Jurisdiccion As String
    Public Property JurisdiccionNombre As String
    Public Property SubtotalUsado As Decimal
    'A qué opción de ecom corresponde este cupo
    Public Property Origen As String = "P051"
#End Region

End Class
