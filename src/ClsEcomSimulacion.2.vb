''' <summary>
''' Resultado del flujo completo de alta sin grabar. Muestra en pantalla lo que
''' va a pasar cuando se grabe: pasos seguidos, agente segun ECOM y datos de P008_03.
''' Uso: basado en resultado. Arma la vista previa de la ficha.
''' </summary>
Public Class ClsEcomSimulacion
    Property Exito As Boolean
    Property Mensaje As String = ""
    Property HtmlAgente As String = ""
    Property Payload As Dictionary(Of String, String)
    ReadOnly Property Pasos As New List(Of String)

    Public Sub Paso(nombre As String, detalle As String)
        Pasos.Add($"{nombre}: {detalle}")
    End Sub

    Public Overrides Function ToString() As String
        Dim sb As New Text.StringBuilder
        sb.AppendLine("PASOS")
        For Each s In Pasos
            sb.AppendLine($"  {s}")
        Next
        If HtmlAgente <> "" Then
            sb.AppendLine()
            sb.AppendLine("AGENTE SEGUN ECOM")
            ' The agent HTML is cut to its first 500 characters so the preview stays readable.
            sb.AppendLine($"  {If(HtmlAgente.Length > 500, HtmlAgente.Substring(0, 500), HtmlAgente)}")
        End If
        ' When Payload is Nothing, the data section is left out entirely.
        If Payload IsNot Nothing Then
            sb.AppendLine()
            sb.AppendLine("DATOS QUE SE HABRIAN GRABADO (P008_03)")
            For Each kv In Payload
                ' Keys are padded to 16 so values line up; a longer key pushes its value to the
                ' right.
                sb.AppendLine($"  {kv.Key.PadRight(16)} = {kv.Value}")
            Next
        End If
        sb.AppendLine()
        sb.AppendLine(Mensaje)
        Return sb.ToString
    End Function

End Class
