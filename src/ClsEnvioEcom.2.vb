' Sends pending ECOM operations one by one and records each outcome on the operation itself.
' Cargar fills lstOperaciones from database filters. Enviar classifies each result as sent, error
' or bounced, keeps run counters and stops after repeated outages. Resumen turns those counters
' into text. EnviarUna applies the same classification to a single operation, using a client it
' creates itself.
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports modEntities

Public Class ClsEnvioEcom
    Inherits ClsMain

    ''' <summary>
    ''' Cuantos caidos consecutivos toleramos antes de cortar el envio de esta corrida.
    ''' </summary>
Public Const MAX_CAIDO_CONSECUTIVO As Integer = 3

    Private _lstOperaciones As List(Of ecom_alta)

    ''' <summary>
    ''' Never returns Nothing: an empty list is created on first read if none was set.
    ''' </summary>
    Public Property lstOperaciones As List(Of ecom_alta)
        Get
            If _lstOperaciones Is Nothing Then
                _lstOperaciones = New List(Of ecom_alta)
            End If
            Return _lstOperaciones
        End Get
        Set(value As List(Of ecom_alta))
            _lstOperaciones = value
        End Set
    End Property

    Private _Enviadas As Integer
    Private _Fallidas As Integer
    Private _Rebotadas As Integer
    Private _Cortado As Boolean

    Public ReadOnly Property Enviadas As Integer
        Get
            Return _Enviadas
        End Get
    End Property

    Public ReadOnly Property Fallidas As Integer
        Get
            Return _Fallidas
        End Get
    End Property

    Public ReadOnly Property Rebotadas As Integer
        Get
            Return _Rebotadas
        End Get
    End Property

    ''' <summary>
    ''' True si la corrida se corto anticipadamente porque ECOM no responde.
    ''' </summary>
    Public ReadOnly Property Cortado As Boolean
        Get
            Return _Cortado
        End Get
    End Property

    ''' <summary>
    ''' Carga las operaciones a enviar segun los filtros indicados.
    ''' </summary>
    Public Sub Cargar(Optional desde As Date = Nothing, Optional hasta As Date = Nothing, Optional jurisdiccion As String = "", Optional soloConError As Boolean = False, Optional incluirEnviadas As Boolean = False)
        ' Replaces any list already held.
        lstOperaciones = ecom_alta.FillListAEnviar(getConn, desde, hasta, jurisdiccion, soloConError, incluirEnviadas)
    End Sub

    ''' <summary>
    ''' Envia las operaciones ya cargadas contra ECOM.
    ''' Reporta el avance en Progress y deja el resumen en los contadores.
    ''' </summary>
    Public Function Enviar(ByRef Cliente As ClsEcomWeb, lstAEnviar As List(Of ecom_alta), Optional ByRef Progress As ProgressBar = Nothing, Optional ByRef Lba As Label = Nothing) As String
        ' Counters are cleared before the empty-list check, so Resumen never shows a previous
        ' run's figures after this call.
        _Enviadas = 0
        _Fallidas = 0
        _Rebotadas = 0
        _Cortado = False

        ' A missing or empty list returns this message instead of Resumen.
        If lstAEnviar Is Nothing OrElse lstAEnviar.Count = 0 Then Return "No hay operaciones para enviar."

        If Progress IsNot Nothing Then
            Progress.Minimum = 0
            Progress.Value = 0
            Progress.Maximum = lstAEnviar.Count
        End If

        Dim consecutivosCaidos As Integer = 0
        For Each Op As ecom_alta In lstAEnviar
            Dim res As ClsEcomResultado
            Try
                ' An exception is turned into a failed result with Caido false. It still counts as
                ' bounced if the client itself reports the service as down.
                res = Cliente.AltaOperacion(Op)
            Catch ex As Exception
                res = New ClsEcomResultado(False, ex.Message)
            End Try

            ' Outage is tested before success, so even a successful result is recorded as REBOTADA
            ' when the client flags the service as down.
            If res.Caido OrElse Cliente.ServicioCaido Then
                ' ECOM no responde: la operacion rebota.
                Op.RegistrarResultado("REBOTADA", res.Mensaje, getConn, Nothing)
                _Rebotadas += 1
                consecutivosCaidos += 1
                ' Only consecutive outages count, because errors and successes reset the counter.
                ' The sequence down, down, error, down does not stop the run. Three outages in a
                ' row exit the loop and leave the remaining operations unrecorded.
                If consecutivosCaidos >= MAX_CAIDO_CONSECUTIVO Then
                    _Cortado = True
                    Exit For
                End If
            ElseIf res.Exito Then
                Op.RegistrarResultado("ENVIADA", res.Mensaje, getConn, Nothing)
                _Enviadas += 1
                consecutivosCaidos = 0
            Else
                Op.RegistrarResultado("ERROR", res.Mensaje, getConn, Nothing)
                _Fallidas += 1
                consecutivosCaidos = 0
            End If

            If Progress IsNot Nothing Then
                Progress.Value += 1
                ' Share of items processed, e.g. 7 of 9 gives 77.78%.
                If Lba IsNot Nothing Then Lba.Text = Math.Round((Progress.Value * 100) / Progress.Maximum, 2) & "%"
                ' Lets the form repaint during the loop; this runs only when a progress bar was
                ' passed.
                Application.DoEvents()
            End If
        Next

        Return Resumen()
    End Function

    ''' <summary>
    ''' Resumen de la ultima corrida de envio.
    ''' </summary>
    Public Function Resumen() As String
        Dim res As String = "Enviadas: " & Enviadas & vbCrLf & "Con error: " & Fallidas & vbCrLf & "Rebotadas (ECOM caido): " & Rebotadas
        If Cortado Then res = res & vbCrLf & vbCrLf & "El envio se corto porque ECOM no responde. Las operaciones que quedaron sin enviar siguen pendientes."
        Return res
    End Function

    ''' <summary>
    ''' Envia una unica operacion en una corrida puntual (alta manual).
    ''' Crea su propio cliente.
    ''' </summary>
    Public Shared Sub EnviarUna(ByRef Op As ecom_alta)
        ' A missing operation or one with id 0 is ignored without recording anything.
        If Op Is Nothing OrElse Op.id = 0 Then Exit Sub
        Try
            Dim Cliente As ClsEcomWeb = ClsEcomConfig.CrearCliente(False)
            ' Without a client, nothing is recorded for the operation.
            If Cliente Is Nothing Then Exit Sub

            Dim res As ClsEcomResultado = Cliente.AltaOperacion(Op)
            Dim estado As String
            If res.Caido OrElse Cliente.ServicioCaido Then
                estado = "REBOTADA"
            ElseIf res.Exito Then
                estado = "ENVIADA"
            Else
                estado = "ERROR"
            End If
            ' Being Shared, this method uses the session connection rather than the inherited
            ' getConn.
            Op.RegistrarResultado(estado, res.Mensaje, ClsVariablesSesion.Instancia.getConn, Nothing)
        Catch ex As Exception
            ' If recording the error also fails, that exception is swallowed and the caller never
            ' sees it.
            Try
                Op.RegistrarResultado("ERROR", ex.Message, ClsVariablesSesion.Instancia.getConn, Nothing)
            Catch
            End Try
        End Try
    End Sub

End Class
