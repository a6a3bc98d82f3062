Imports System.Text

''' <summary>
''' Resultado de simular un alta: los datos que surgieron en cada etapa ECOM para poder compararlos contra lo que Normalmente ECOM pide en el flujo.
''' </summary>
Public Class ClsEcomSimulacion
    Public Sub New()
        Pasos = New List(Of ClsEcomPaso)()
    End Sub

    'False si se detuvo la simulacion en el paso en el que falló.
    Public Property Exito As Boolean
    'Mensaje con el detalle del resultado
    Public Property Mensaje As String
    'El texto de la pantalla del agente
    Public Property HtmlAgente As String
    'Pasos ejecutados (POST reales), en orden, para detectar qué exige ECOM o qué envía que no se necesita.
    Public Property Pasos As List(Of ClsEcomPaso)
    'Los datos del POST de grabado
    Public Property Payload As Dictionary(Of String, String)

    Public Sub Paso(nombre As String, resumen As String)
        Pasos.Add(New ClsEcomPaso With {.Nombre = nombre, .Resumen = resumen})
    End Sub

    'Arma un reporte legible con los pasos y los datos recolectados a cada paso, para su diagnostico
    Public Shared Function DiagnosticoHtml(Sim As ClsEcomSimulacion) As String
        If Sim Is Nothing Then Return ""
        Dim sb As New StringBuilder()

        'Al inicio, lo importante es saber si el flujo tuvo exito o se cayó, y dónde.
        sb.Append(If(Sim.Exito, "CARGA EXITOSA", "CARGA RECHAZADA") & "<br><br>")
        sb.Append("PASOS EJECUTADOS<br>")
        For Each P In Sim.Pasos
            sb.Append(" • ").Append(P.Nombre.PadRight(18)).Append(": ").Append(P.Resumen).Append("<br>")
        Next

        Dim itm As Integer = 1
        'Los datos obtenidos de la pagina de agente
        If Sim.HtmlAgente IsNot Nothing AndAlso Sim.HtmlAgente.Trim() <> "" Then
            sb.Append("<br>INFORMACION DE LA PAGINA DE AGENTE<br>")
            sb.Append(Sim.HtmlAgente).Append("<br>")
            itm += 1
        End If
        'Si llegó hasta el grabado, los campos que se enviarían a ECOM.
        If Sim.Payload IsNot Nothing AndAlso Sim.Payload.Count > 0 Then
            sb.Append("<br>" & itm.ToString() & ". DATOS GRABADOS<br>")
            For Each par In Sim.Payload
                sb.Append(" • ").Append(par.Key.PadRight(16)).Append(": ").Append(If(par.Value, "")).Append("<br>")
            Next

        End If

        Return sb.ToString()
    End Function
End Class

Public Class ClsEcomPaso
    Public Property Nombre As String
    Public Property Resumen As String
End Class
