''' <summary>
''' Informacion de cupo de un cliente tal como la devuelve ECOM (vista previa).
''' Uso: basado en resultado. Solo para mostrar - no previsualiza el saldo de lotes.
''' </summary>
Public Class ClsEcomCupo
    ''' <summary>
    ''' Dni is set only by the constructor; the other figures can still be changed afterwards.
    ''' </summary>
    ReadOnly Property Dni As Integer
    Property CupoTotal As Decimal
    Property SubtotalUsado As Decimal
    Property CupoDisponible As Decimal
    Property PorcentajeDisponible As Decimal
    Property Jurisdiccion As String = ""
    Property JurisdiccionNombre As String = ""
    Property Origen As String = ""

    Public Sub New(dni As Integer, cupoTotal As Decimal, subtotalUsado As Decimal, cupoDisponible As Decimal)
        _Dni = dni
        Me.CupoTotal = cupoTotal
        Me.SubtotalUsado = subtotalUsado
        Me.CupoDisponible = cupoDisponible
    End Sub

    Public Overrides Function ToString() As String
        Dim sb As New Text.StringBuilder
        sb.AppendLine($"Documento: {Dni}")
        If Jurisdiccion <> "" OrElse JurisdiccionNombre <> "" Then sb.AppendLine($"Jurisdiccion: {Jurisdiccion} {JurisdiccionNombre}")
        ' ":c" formats with the currency of the current culture.
        sb.AppendLine($"Cupo haber 50%:  {CupoTotal:c}")
        sb.AppendLine($"Cupo afectado:   {SubtotalUsado:c}")
        ' The percentage shows only when it is above zero; zero or negative prints just the
        ' amount.
        sb.AppendLine($"Cupo disponible: {CupoDisponible:c}{If(PorcentajeDisponible > 0, $"  ({PorcentajeDisponible:N2}%)", "")}")
        If Origen <> "" Then sb.AppendLine($"(dato tomado de {Origen})")
        Return sb.ToString
    End Function
End Class
