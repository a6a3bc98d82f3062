' Holds one agent's quota figures and renders them as a readable multi-line text block. The
' constructor fixes the document number and the three amounts. Percentage, jurisdiction and origin
' are set afterwards and only change what ToString prints.
Imports System.Text
Imports modEntities

    ''' <summary>
    ''' Cupos del agente.
    ''' </summary>
Public Class ClsEcomCupo

    Public ReadOnly Property Dni As Integer
    Public Property CupoTotal As Decimal
    Public Property SubtotalUsado As Decimal
    Public Property CupoDisponible As Decimal
    Public Property PorcentajeDisponible As Decimal

    ''' <summary>
    ''' Jurisdiccion del agente.
    ''' </summary>
    Public Property Jurisdiccion As String = ""

    ''' <summary>
    ''' Nombre de la jurisdiccion.
    ''' </summary>
    Public Property JurisdiccionNombre As String = ""

    ''' <summary>
    ''' De donde se tomaron estos cupos.
    ''' </summary>
    Public Property Origen As String = ""

    ''' <summary>
    ''' Dni has no setter, so it is written through its backing field and cannot change later.
    ''' PorcentajeDisponible stays 0 unless it is assigned afterwards.
    ''' </summary>
    Public Sub New(dni As Integer, cupoTotal As Decimal, subtotalUsado As Decimal, cupoDisponible As Decimal)
        _Dni = dni
        Me.CupoTotal = cupoTotal
        Me.SubtotalUsado = subtotalUsado
        Me.CupoDisponible = cupoDisponible
    End Sub

    Public Overrides Function ToString() As String
        Dim sb As New StringBuilder
        sb.AppendLine("Documento: " & Dni)
        If Jurisdiccion <> "" OrElse JurisdiccionNombre <> "" Then sb.AppendLine("Jurisdiccion: " & Jurisdiccion & " " & JurisdiccionNombre)
        sb.AppendLine(String.Format("Cupo haber 50%:  {0:c}", CupoTotal))
        sb.AppendLine(String.Format("Cupo afectado:   {0:c}", SubtotalUsado))
        ' The percentage suffix appears only when it is above zero: 37.5 prints as "  (37.50%)"
        ' and 0 prints nothing. Amounts use the current culture's currency format.
        sb.AppendLine(String.Format("Cupo disponible: {0:c}{1}", CupoDisponible, If(PorcentajeDisponible > 0, String.Format("  ({0:N2}%)", PorcentajeDisponible), "")))
        If Origen <> "" Then sb.AppendLine("(dato tomado de " & Origen & ")")
        Return sb.ToString
    End Function

End Class
