' Sends pending ECOM operations to the client one at a time and records each outcome in the
' database. Cargar fills lstOperaciones through ecom_alta. Enviar walks a given list, rechecks
' each operation with SigueEnviable, calls Cliente.AltaOperacion and writes REBOTADA, ENVIADA or
' ERROR through RegistrarResultado, updating the counters that Resumen reads. EnviarUna follows
' the same path for a single operation, using a client it creates itself.
Imports System.Windows.Forms
Imports modEntities

''' <summary>
''' Orquesta el envio de operaciones pendientes a ECOM.
''' Uso: ciclo de vida - Declarar, darle los datos y, para cada uno, mandar a enviar.
''' </summary>
Public Class ClsEnvioEcom : Inherits modEntities.ClsMain

    ''' <summary>
    ''' Only consecutive down results count, because an ENVIADA or ERROR result resets the streak;
    ''' for example, down, down, error, down, down does not cut the batch.
    ''' </summary>
    Public Const MAX_CAIDO_CONSECUTIVO As Integer = 3

    Private _lstOperaciones As List(Of ecom_alta)

    Public Property lstOperaciones As List(Of ecom_alta)
        Get
            ' Created on first read, so callers never get Nothing even after the setter stored
            ' Nothing.
            If _lstOperaciones Is Nothing Then _lstOperaciones = New List(Of ecom_alta)
            Return _lstOperaciones
        End Get
        Set(value As List(Of ecom_alta))
            _lstOperaciones = value
        End Set
    End Property

    Public ReadOnly Property Enviadas As Integer
    Public ReadOnly Property Fallidas As Integer
    Public ReadOnly Property Rebotadas As Integer
    Public ReadOnly Property Cortado As Boolean

    Public Sub Cargar(Optional desde As Date = Nothing, Optional hasta As Date = Nothing, Optional jurisdiccion As String = "", Optional soloConError As Boolean = False, Optional incluirEnviadas As Boolean = False)
        lstOperaciones = ecom_alta.FillListAEnviar(getConn, desde, hasta, jurisdiccion, soloConError, incluirEnviadas)
    End Sub

    Public Function Enviar(ByRef Cliente As ClsEcomWeb, lstAEnviar As List(Of ecom_alta), Optional ByRef Progress As ProgressBar = Nothing, Optional ByRef Lba As Label = Nothing) As String

        ' The counters are reset on every call, so Resumen reports only the last batch; an empty
        ' list returns early with all four still at zero.
        _Enviadas = 0
        _Fallidas = 0
        _Rebotadas = 0
        _Cortado = False

        If lstAEnviar Is Nothing OrElse lstAEnviar.Count = 0 Then Return "No hay operaciones para enviar."

        If Progress IsNot Nothing Then
            Progress.Minimum = 0
            Progress.Value = 0
            Progress.Maximum = lstAEnviar.Count
        End If

        Dim CaidosConsecutivos As Integer = 0

        For Each op In lstAEnviar

            ' A skipped operation still moves the progress bar so that it can reach Maximum, but
            ' it does not update the label.
            If Not SigueEnviable(op) Then
                If Progress IsNot Nothing Then Progress.Value += 1
                Continue For
            End If

            Dim Resultado As ClsEcomResultado
            Try
                Resultado = Cliente.AltaOperacion(op)
            Catch ex As Exception
                ' A client exception becomes a plain failure that is not marked as down, so it is
                ' recorded as ERROR unless Cliente.ServicioCaido is set.
                Resultado = New ClsEcomResultado(False, ex.Message)
            End Try

            ' The down check comes before Exito, so a down signal wins even when Exito is true.
            If Resultado.Caido OrElse Cliente.ServicioCaido Then

                op.RegistrarResultado("REBOTADA", Resultado.Mensaje, getConn, Nothing)
                _Rebotadas += 1
                CaidosConsecutivos += 1
                ' The third operation is recorded as REBOTADA before the cut; the rest of the list
                ' is left untouched and the bar is not advanced.
                If CaidosConsecutivos >= MAX_CAIDO_CONSECUTIVO Then
                    _Cortado = True
                    Exit For
                End If

            ElseIf Resultado.Exito Then

                op.RegistrarResultado("ENVIADA", Resultado.Mensaje, getConn, Nothing)
                _Enviadas += 1
                CaidosConsecutivos = 0

            Else

                op.RegistrarResultado("ERROR", Resultado.Mensaje, getConn, Nothing)
                _Fallidas += 1
                CaidosConsecutivos = 0

            End If

            If Progress IsNot Nothing Then
                Progress.Value += 1
                ' For example, a value of 1 out of 3 shows 33.33%.
                If Lba IsNot Nothing Then Lba.Text = $"{Math.Round((Progress.Value * 100) / Progress.Maximum, 2)}%"
                Application.DoEvents()
            End If

        Next

        Return Resumen()

    End Function

    ''' <summary>
    ''' Relee la operacion para confirmar que sigue Pendiente o con Error y refresca el estado en el objeto.
    ''' </summary>
    Public Shared Function SigueEnviable(ByRef Op As ecom_alta) As Boolean
        ' The operation is read again from the database; an id of 0 afterwards means the row was
        ' not found.
        Dim fresco As New ecom_alta
        fresco.FillByecom_alta(Op.id, ClsVariablesSesion.Instancia.getConn)
        If fresco.id = 0 Then Return False
        ' The fresh estado is copied onto the caller's object, so later code sees the current
        ' state.
        Op.estado = fresco.estado
        Return fresco.v_EsEnviable
    End Function

    Public Function Resumen() As String

        Dim txt As String = $"Enviadas: {Enviadas}{vbCrLf}Con error: {Fallidas}{vbCrLf}Rebotadas (ECOM caido): {Rebotadas}"
        If Cortado Then txt &= vbCrLf & vbCrLf & "El envio se corto porque ECOM no responde. Las operaciones que quedaron sin enviar siguen pendientes."

        Return txt

    End Function

    ''' <summary>
    ''' Manda una sola operacion a ECOM: lo que hacen el boton y la grilla.
    ''' </summary>
    Public Shared Sub EnviarUna(ByRef Op As ecom_alta)

        If Op Is Nothing OrElse Op.id = 0 Then Exit Sub

        Try

            ' Si ya no esta enviable (la estan procesando o ya esta Enviada/Rebotada), no se toca.
            If Not SigueEnviable(Op) Then Exit Sub

            Dim Cliente = ClsEcomConfig.CrearCliente(False)
            If Cliente Is Nothing Then Exit Sub

            Dim Resultado = Cliente.AltaOperacion(Op)

            Dim Estado As String
            ' The same precedence as in Enviar: a down signal overrides Exito.
            If Resultado.Caido OrElse Cliente.ServicioCaido Then Estado = "REBOTADA" Else Estado = If(Resultado.Exito, "ENVIADA", "ERROR")

            Op.RegistrarResultado(Estado, Resultado.Mensaje, ClsVariablesSesion.Instancia.getConn, Nothing)

        Catch ex As Exception

            ' If recording the error fails too, that failure is swallowed, so EnviarUna never
            ' throws.
            Try
                Op.RegistrarResultado("ERROR", ex.Message, ClsVariablesSesion.Instancia.getConn, Nothing)
            Catch ex2 As Exception
            End Try

        End Try

    End Sub

End Class
