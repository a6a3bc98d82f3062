' Collects a trace of a simulated ECOM operation, the agent HTML returned and the fields that
' would have been saved, then renders them as a plain-text report. Paso appends steps in call
' order, and ToString prints them in that order before the optional HTML and field sections.
Imports System.Collections.Generic
Imports modEntities

    ''' <summary>
    ''' Resultado de una simulacion contra ECOM: pasos seguidos, datos del
    ''' agente segun ECOM y los datos que se habrian grabado.
    ''' </summary>
Public Class ClsEcomSimulacion
        Public Property Exito As Boolean
        Public Property Mensaje As String = ""
        Public Property HtmlAgente As String = ""
        Public Property Payload As Dictionary(Of String, String)
        Public ReadOnly Property Pasos As New List(Of String)

        Public Sub Paso(nombre As String, detalle As String)
            ' Each step is stored as "name: detail".
            Pasos.Add(nombre & ": " & detalle)
        End Sub

        Public Overrides Function ToString() As String
            Dim sb As New Text.StringBuilder
            sb.AppendLine("PASOS")
            For Each p In Pasos
                sb.AppendLine("  " & p)
            Next
            If HtmlAgente <> "" Then
                sb.AppendLine()
                sb.AppendLine("AGENTE SEGUN ECOM")
                ' HTML longer than 500 characters is cut to its first 500.
                sb.AppendLine("  " & If(HtmlAgente.Length > 500, HtmlAgente.Substring(0, 500), HtmlAgente))
            End If
            If Payload IsNot Nothing Then
                sb.AppendLine()
                sb.AppendLine("DATOS QUE SE HABRIAN GRABADO (P008_03)")
                For Each kv In Payload
                    ' Keys are padded to 16 characters so the values line up. Longer keys are
                    ' printed whole and push their value to the right.
                    sb.AppendLine("  " & kv.Key.PadRight(16) & " = " & kv.Value)
                Next
            End If
            sb.AppendLine()
            sb.AppendLine(Mensaje)
            Return sb.ToString
        End Function

    End Class
