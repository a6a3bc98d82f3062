Imports System.IO
Imports System.Text

''' <summary>
''' Funciones de uso general del sistema.
''' </summary>
Public Module FuncUtiles

    ''' <summary>Completa el texto a la izquierda con el caracter hasta el largo; con recortar,
    ''' un texto mas largo queda en sus ultimos caracteres.</summary>
    Public Function CerosAIzq(texto As String, largo As Integer, caracter As String, recortar As Boolean) As String
        Dim _Texto = If(texto, "").PadLeft(largo, CChar(caracter))
        If recortar AndAlso _Texto.Length > largo Then _Texto = _Texto.Substring(_Texto.Length - largo)
        Return _Texto
    End Function

    ''' <summary>Importe de la primera cuota: las demas van truncadas al centavo y la
    ''' diferencia del redondeo queda en la primera.</summary>
    Public Function PrimerCuota(importe As Decimal, cuotas As Integer) As Decimal
        If cuotas <= 1 Then Return importe
        Dim _Cuota = Math.Truncate(importe / cuotas * 100D) / 100D
        Return importe - _Cuota * (cuotas - 1)
    End Function

    Public Function getUltimoDiaDelMes(fecha As Date) As Date
        Return New Date(fecha.Year, fecha.Month, Date.DaysInMonth(fecha.Year, fecha.Month))
    End Function

    ''' <summary>Pide un nombre de archivo y graba en el las columnas visibles de la grilla,
    ''' en CSV para abrir con Excel.</summary>
    Public Sub DataGridView2Excel(dgv As DataGridView)
        Using dlg As New SaveFileDialog
            dlg.Filter = "Archivo CSV para Excel (*.csv)|*.csv"
            dlg.FileName = "Exportacion_" & Now.ToString("yyyyMMdd_HHmm") & ".csv"
            If dlg.ShowDialog() <> DialogResult.OK Then Exit Sub
            GrabarCsv(dgv, dlg.FileName)
        End Using
    End Sub

    Private Sub GrabarCsv(dgv As DataGridView, ruta As String)
        Dim columnas = dgv.Columns.Cast(Of DataGridViewColumn).Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).ToList
        Dim sb As New StringBuilder
        sb.AppendLine(String.Join(";", columnas.Select(Function(c) Campo(c.HeaderText))))
        For Each fila As DataGridViewRow In dgv.Rows
            If fila.IsNewRow Then Continue For
            sb.AppendLine(String.Join(";", columnas.Select(Function(c) Campo(fila.Cells(c.Index).FormattedValue))))
        Next
        File.WriteAllText(ruta, sb.ToString, New UTF8Encoding(True))
    End Sub

    Private Function Campo(valor As Object) As String
        Dim s = If(valor Is Nothing, "", valor.ToString)
        If s.IndexOfAny({";"c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then s = """" & s.Replace("""", """""") & """"
        Return s
    End Function

End Module
