Imports modEntities

''' <summary>
''' Resumen de lo que pasa al generar un archivo de alta/modificación:
''' cuántas operaciones van, el importe total y cuáles quedan afuera y por qué.
''' </summary>
Public Class ClsSumeGeneracion

    Public Property Archivo As String = ""
    Public Property Generadas As Integer
    Public Property NroDesde As Long
    Public Property NroHasta As Long
    Public Property Total As Decimal
    Public Property CuilCalculados As Integer   'CUIL calculado por DNI y sexo (no estaba cargado o no coincidía)
    ''' <summary>
    ''' Keyed by the exact reason text, so two spellings of one reason show up as two separate
    ''' groups.
    ''' </summary>
    Private _Excluidas As New Dictionary(Of String, List(Of ecom_alta))  'Motivo -> operaciones
    Public ReadOnly Property Excluidas As Dictionary(Of String, List(Of ecom_alta))
        Get
            Return _Excluidas
        End Get
    End Property

    ''' <summary>
    ''' Creates the list for a reason on first use. The same operation can be added more than once,
    ''' under one reason or several.
    ''' </summary>
    Public Sub Excluir(Op As ecom_alta, motivo As String)
        If Not _Excluidas.ContainsKey(motivo) Then _Excluidas(motivo) = New List(Of ecom_alta)
        _Excluidas(motivo).Add(Op)
    End Sub

    Public Overrides Function ToString() As String
        Dim s As New Text.StringBuilder
        ' When nothing was generated, the file block is skipped, but exclusions are still listed
        ' below.
        If Generadas > 0 Then
            s.AppendLine("Archivo: " & Archivo)
            s.AppendLine("Operaciones: " & Generadas & "  (Nro. de servicio " & NroDesde & " a " & NroHasta & ")")
            ' "c" formats with the current culture's currency symbol and separators.
            s.AppendLine("Importe total: " & Total.ToString("c"))
            If CuilCalculados > 0 Then s.AppendLine("CUIL calculado por DNI y sexo (no estaba cargado o no coincidia): " & CuilCalculados)
            s.AppendLine()
            s.AppendLine("Quedaron EN ARCHIVO: no se vuelven a mandar hasta importar la respuesta de ECOM.")
        Else
            s.AppendLine("No se genero ningun archivo.")
        End If
        If Excluidas.Count > 0 Then
            s.AppendLine()
            s.AppendLine("Quedaron afuera (siguen como estaban):")
            For Each kv In Excluidas
                s.AppendLine("  " & kv.Value.Count & " x " & kv.Key)
                ' Lists at most 10 operations per reason. The count line above still shows the
                ' full number.
                For Each Op In kv.Value.Take(10)
                    s.AppendLine("      " & Op.v_Documento & "  " & Op.nya)
                Next
                If kv.Value.Count > 10 Then s.AppendLine("      ...")
            Next
        End If
        Return s.ToString()
    End Function

End Class

''' <summary>
''' Resumen de lo que pasa al importar la respuesta del banco.
''' </summary>
Public Class ClsSumeRespuesta

    Public Property Aceptadas As Integer      '  quedan ENVIADA
    Public Property Rechazadas As Integer     '  quedan ERROR
    Public Property YaProcesadas As Integer   '  ya tenían resultado
    Public Property NoEncontradas As Integer  '  Nro. de servicio que no es nuestro o no existe
    Public Property Ilegibles As Integer      '  filas sin Nro. de servicio legible
    Public Property SinRespuesta As Integer   '  ops de los archivos importados que la respuesta no menciona
    ''' <summary>
    ''' Read-only refers only to the reference. Callers add file names to this same list.
    ''' </summary>
    Public ReadOnly Property Archivos As New List(Of String)

    ''' <summary>
    ''' Accepted and rejected counts are always printed, even when zero. The other counts appear
    ''' only when above zero.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim s As New Text.StringBuilder
        s.AppendLine("Aceptadas (quedan ENVIADA): " & Aceptadas)
        s.AppendLine("Rechazadas (quedan ERROR, se pueden corregir y volver a mandar): " & Rechazadas)
        If YaProcesadas > 0 Then s.AppendLine("Ya tenian resultado (no se tocaron): " & YaProcesadas)
        If NoEncontradas > 0 Then s.AppendLine("Nro. de servicio que no es nuestro o no existe: " & NoEncontradas)
        If Ilegibles > 0 Then s.AppendLine("Filas sin Nro. de servicio legible: " & Ilegibles)
        If Archivos.Count > 0 Then s.AppendLine("Archivos: " & String.Join(", ", Archivos))
        If SinRespuesta > 0 Then
            s.AppendLine()
            s.AppendLine("Operaciones de esos archivos que la respuesta no menciona: " & SinRespuesta)
        End If
        Return s.ToString()
    End Function

End Class
