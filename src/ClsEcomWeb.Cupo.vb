Partial Public Class ClsEcomWeb

    ''' <summary>
    ''' Devuelve el cupo disponible del agente para una jurisdicción. Prioriza el resumen de cuenta y
    ''' si no lo puede obtener cae al método secundario
    ''' </summary>
    Public Function ObtenerCupo(dni As Integer, tipoDoc As Integer, jurisdiccion As String) As ClsEcomCupo
        AsegurarLogin()

        '1. Se intenta con el resumen de cuenta (P010_01), fuente preferida.
        Dim cupoDeTabla = ExtraerCupoDeTablaCupos(PedirResumen(dni, tipoDoc, jurisdiccion), dni, jurisdiccion)
        If cupoDeTabla IsNot Nothing Then Return cupoDeTabla

        '2. Si no se pudo en el paso anterior, se revierte al método histórico P051_01.
        Return ObtenerCupoP051(dni, tipoDoc, jurisdiccion)
    End Function

End Class
