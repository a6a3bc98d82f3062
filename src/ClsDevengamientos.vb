' Builds and posts accrual entries in the accounting journal (libro_diario) and finds overdue
' balances that still lack penalty-interest entries. DevengarCuotaSocial fills the shared
' lstLibroDiario with one pending debit per client due for the period. Devengar then inserts a
' proceso record, turns those pending lines into grouped debits plus one credit per account, posts
' them through libro_diario.AsientoContable on the current transaction, and clears the list. So
' DevengarCuotaSocial must run first, and a transaction must be open before Devengar.
' PreguntarDevengamientoCuota chains both for one client behind a confirmation, while
' BuscarPunitoriosPendientes works on its own from stored balances.
Imports System.Windows.Forms
Imports modEntities
Imports modFunciones

Public Class ClsDevengamientos
    Inherits ClsMain
    Private _lstLibroDiario As List(Of libro_diario)
    ''' <summary>
    ''' Created lazily, so assigning Nothing acts as a reset: the next read returns a new empty list
    ''' rather than Nothing.
    ''' </summary>
    Property lstLibroDiario As List(Of libro_diario)
        Get
            If _lstLibroDiario Is Nothing Then _lstLibroDiario = New List(Of libro_diario)
            Return _lstLibroDiario
        End Get
        Set(value As List(Of libro_diario))
            _lstLibroDiario = value
        End Set
    End Property

    Public Sub DevengarCuotaSocial(nombreProcesoCat As String, periodo As Date, Optional cli As cliente = Nothing)
        Dim ProcID As Integer = 0
        If cli IsNot Nothing Then ProcID = cli.id
        ' Cleared before any early exit, so callers that check Count after a configuration error
        ' see zero lines.
        lstLibroDiario = Nothing

        Dim serv_ID = cfg_Configuracion.Param_ID_SERVICIO_ORDEN_BENEFICIO
        Dim vCuentaCuotaSocial As Integer
        ' Fails when the configured service id is zero or negative, or is not among the loaded
        ' services; no lines are built in that case.
        If serv_ID > 0 AndAlso ClsEnumerados.Instancia.lstServicio.Exists(Function(x) x.id = serv_ID) Then
            vCuentaCuotaSocial = ClsEnumerados.Instancia.lstServicio.Find(Function(x) x.id = serv_ID).cuenta_id
        Else
            MessageBox.Show("No se encontró el servicio definido por defecto para la orden de beneficio. Por favor, verifique la configuración del parametro ID SERVICO ORDEN BENEFICIO.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' Every line from one call shares this comprobante, so Devengar's grouping by entity,
        ' account and comprobante merges them per client.
        Dim periodoComp = periodo.Year & FuncUtiles.CerosAIzq(periodo.Month, 2)

        ' Matching ignores case and surrounding spaces, so " cuota social" finds the "CUOTA
        ' SOCIAL" category.
        Dim vProcCat = ClsEnumerados.Instancia.lstProcesoCat.Find(Function(x) x.descripcion.Trim.ToUpper = nombreProcesoCat.Trim.ToUpper)
        If vProcCat Is Nothing Then
            MessageBox.Show("No se encontró el proceso " & nombreProcesoCat & ". Consulte con el administrador del sistema.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        'traer clientes que deban devengar
        Dim lstClientes = cliente.FillListByProcesoADevengar(getConn, vProcCat.id, periodo, ProcID, False, True, 0)
        Dim clienteIds As List(Of Integer) = lstClientes.Select(Function(X) X.entidad_id).ToList
        ' Client details for all entities come from one batch query and are attached by
        ' entidad_id, avoiding a query per client.
        Dim lstEntsForClts = cliente.FillListByClienteIds(clienteIds, ClsVariablesSesion.Instancia.getConn)
        For Each regCliente In lstClientes
            regCliente.Cliente = lstEntsForClts.Find(Function(X) X.entidad_id = regCliente.entidad_id)
        Next

        For Each regCliente In lstClientes
            Dim vNvoLibro As New libro_diario
            vNvoLibro.cuota = 1
            vNvoLibro.cuenta_id = vCuentaCuotaSocial
            vNvoLibro.comprobante = periodoComp
            vNvoLibro.cuotas = 1
            vNvoLibro.entidad_id = regCliente.entidad_id
            vNvoLibro.Entidad = regCliente
            ' The debit amount is the client's vImporteCuota; each line has haber 0, so later sums
            ' of debe minus haber equal this amount.
            vNvoLibro.debe = regCliente.Cliente.vImporteCuota
            vNvoLibro.haber = 0
            vNvoLibro.moneda_id = 1
            vNvoLibro.conciliado = True
            vNvoLibro.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            lstLibroDiario.Add(vNvoLibro)
        Next
    End Sub

    Public Sub Devengar(Operacion As String, Fecha As Date, Optional ProcesoTomaFechaImputacion As Boolean = False)
        'insert case proceso
        Dim vProc As New proceso(Operacion, "", Nothing, "")
        With vProc
            ' Inserted first so vProc.id exists when it is copied into proceso_id on every
            ' generated line.
            .Insert(getConn, gettrn)
            ' When requested, the observation keeps the original insert timestamp, and fechahora
            ' is overwritten with Fecha and saved again.
            If ProcesoTomaFechaImputacion = True Then
                vProc.observacion = "Devengado el: " & vProc.fechahora
                vProc.fechahora = Fecha
                .UpdateConFecha(getConn, gettrn)
            End If
        End With
        Dim lstDiariosParaConciliar = New List(Of libro_diario)
        ' Pending lines with the same entity, account and comprobante collapse into one debit. For
        ' example, debits of 100 and 50 with haber 0 give a single debe of 150, and cuota takes
        ' the highest value. Cuenta, cuotas, moneda and sucursal come from the group's first line.
        For Each regCuotas In (From diario In lstLibroDiario
                               Group By diario.entidad_id, diario.cuenta_id, diario.comprobante Into Group, vTotal = Sum(diario.debe - diario.haber),
                               vCuota = Max(diario.cuota)
                               Select vTotal, vCuota, cuenta_id, comprobante, entidad_id, Group.First.Cuenta, Group.First.cuotas, Group.First.moneda_id, Group.First.sucursal_id).ToList
            Dim nvoLib = New libro_diario
            nvoLib.cuota = regCuotas.vCuota
            nvoLib.cuenta_id = regCuotas.cuenta_id
            nvoLib.cuotas = regCuotas.cuotas
            nvoLib.comprobante = regCuotas.comprobante
            nvoLib.entidad_id = regCuotas.entidad_id
            ' Rounded to four decimals with midpoints away from zero, so 12.34565 becomes 12.3457.
            nvoLib.debe = Math.Round(regCuotas.vTotal, 4, MidpointRounding.AwayFromZero)
            nvoLib.haber = 0
            nvoLib.moneda_id = regCuotas.moneda_id
            nvoLib.conciliado = True
            nvoLib.sucursal_id = regCuotas.sucursal_id
            nvoLib.vencimiento = Fecha
            nvoLib.proceso_id = vProc.id
            lstDiariosParaConciliar.Add(nvoLib)
        Next
        ' Second pass: one balancing credit per account, summed over v_Importe across all
        ' entities.
        For Each regCuotas In (From diario In lstLibroDiario
                               Group By diario.cuenta_id Into Group, vTotal = Sum(diario.v_Importe)
                               Select vTotal, Group.First.Cuenta).ToList
            Dim nvoLib = New libro_diario
            nvoLib.cuota = 1
            ' The credit goes to the account's ingreso account and is booked against the session
            ' branch's entity, not a client.
            nvoLib.cuenta_id = regCuotas.Cuenta.ingreso
            nvoLib.cuotas = 1
            nvoLib.entidad_id = ClsVariablesSesion.Instancia.Sucursal.entidad_id
            nvoLib.debe = 0
            nvoLib.haber = Math.Round(regCuotas.vTotal, 4, MidpointRounding.AwayFromZero)
            nvoLib.moneda_id = 1
            nvoLib.conciliado = True
            nvoLib.sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            nvoLib.vencimiento = Fecha
            nvoLib.proceso_id = vProc.id
            lstDiariosParaConciliar.Add(nvoLib)
        Next

        ' Debits and credits are posted together on the caller's transaction. Commit or rollback
        ' is left to the caller.
        libro_diario.AsientoContable(lstDiariosParaConciliar, getConn, gettrn)
        ' Reset so that a second call cannot post the same pending lines again.
        lstLibroDiario = Nothing
    End Sub

    Public Sub PreguntarDevengamientoCuota(cli As cliente)
        DevengarCuotaSocial("CUOTA SOCIAL", ClsMain.FechaHoy, cli)
        ' The question is shown only when at least one line was built for this client and the
        ' current period. No is the default button.
        If lstLibroDiario.Count > 0 Then
            If MessageBox.Show("¿Desea devengar la cuota societaria para el período " & ClsMain.FechaHoy.ToString("y") & " para el nuevo asociado?", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.None, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                Dim fechaDevengar = ClsMain.FechaHoy
                Dim commitTrn = False
                ' Devengar uses gettrn, so the transaction has to be opened before calling it.
                IniciarTrn()
                Try
                    Devengar("CUOTA SOCIAL", fechaDevengar)
                    gettrn.Commit()
                    commitTrn = True
                Catch ex As Exception
                    gettrn.Rollback()
                    MessageBox.Show(ex.Message)
                End Try

                ' The flag ensures the success message appears only after a commit, not after a
                ' rollback that already showed the error.
                If commitTrn = True Then
                    MessageBox.Show("El devengamiento se generó con exito", "Éxito", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        End If
    End Sub

    Public Function BuscarPunitoriosPendientes(Optional fecha As Date = Nothing) As List(Of libro_diario)
        'buscamos punitorios pendientes en el mes inmediato anterior
        If fecha = Nothing Then fecha = ClsMain.FechaHoy.AddDays(-1)

        Dim vCuents As New List(Of Integer)
        Dim vCuents_PUN As New List(Of Integer)
        ' Capital, interest and VAT accounts of every economic-aid type go into one deduplicated
        ' list, and penalty accounts into another.
        For Each regAyuTip In ClsEnumerados.Instancia.lstAyudaEconomicaTipo
            If Not vCuents.Contains(regAyuTip.cuenta_capital_id) Then vCuents.Add(regAyuTip.cuenta_capital_id)
            If Not vCuents.Contains(regAyuTip.cuenta_interes_id) Then vCuents.Add(regAyuTip.cuenta_interes_id)
            If Not vCuents.Contains(regAyuTip.cuenta_iva_id) Then vCuents.Add(regAyuTip.cuenta_iva_id)
            If Not vCuents_PUN.Contains(regAyuTip.cuenta_punitorio_id) Then vCuents_PUN.Add(regAyuTip.cuenta_punitorio_id)
        Next

        Dim vDiarios = libro_diario.FillSaldoEnFechaCuentas(fecha, String.Join(",", vCuents), True, True)
        Dim vLstCompr = (From x In vDiarios Select x.comprobante).Distinct.ToList

        ' The penalty query is limited to the comprobantes that actually have balances in the main
        ' accounts.
        Dim vDiarios_PUN = libro_diario.FillSaldoEnFechaCuentas(fecha, String.Join(",", vCuents_PUN), False, False, vLstCompr)
        Dim vRet = New List(Of libro_diario)
        For Each vDia In (From ld In vDiarios Group By ld.entidad_id, ld.comprobante Into Group)
            ' The latest vencimiento in each entity/comprobante group supplies the due day used
            ' below.
            Dim vente = (From vD In vDia.Group Let uDia = vD.vencimiento Select uDia).Max
            Dim cuota = (From vD In vDia.Group Let c = vD.cuota Select c).Max
            Dim vDiaPunt = vDiarios_PUN.FindAll(Function(x) x.entidad_id = vDia.entidad_id AndAlso x.comprobante = vDia.comprobante)
            Dim vFechaVencimiento As Date
            ' The due day is clamped to the length of fecha's month. For example, a due day of 31
            ' with fecha in a 30-day month gives day 30 of that month.
            If vente.Day <= LastDay(fecha).Day Then
                vFechaVencimiento = New Date(fecha.Year, fecha.Month, vente.Day)
            Else
                vFechaVencimiento = New Date(fecha.Year, fecha.Month, LastDay(fecha).Day)
            End If
            ' Before the due day, the group is returned only if no penalty line falls after last
            ' month's clamped due date. On or after the due day, it is returned only if none falls
            ' on or after this month's due date. Example: due day 10 and fecha day 5 checks for
            ' penalties after day 10 of the previous month.
            If fecha.Day < vente.Day Then
                'si hoy no "supero" el vencimiento buscamos si hubo puntirios hasta el mes anterior
                If Not vDiaPunt.Exists(Function(x) x.vencimiento > vFechaVencimiento.AddMonths(-1)) Then
                    vRet.AddRange(vDia.Group.ToList)
                End If
            Else
                'si hoy supero el vencimiento buscamos si hubo puntirios hasta el mes en curso
                If Not vDiaPunt.Exists(Function(x) x.vencimiento >= vFechaVencimiento) Then
                    vRet.AddRange(vDia.Group.ToList)
                End If
            End If
        Next
        Return vRet
    End Function

    Private Function BuscarPunitoriosBackground(Optional fecha As Date = Nothing) As List(Of libro_diario)
        Dim runProc = New List(Of libro_diario)
        Dim vPC = ClsEnumerados.Instancia.lstProcesoCat.Find(Function(x) x.descripcion.ToUpper = "INTERESES PUNITORIOS")
        ' Returns an empty list when an "INTERESES PUNITORIOS" process is already recorded for
        ' today.
        If vPC IsNot Nothing Then
            If proceso.ExisteProcesoCategoria(vPC.id, ClsMain.FechaHoy, ClsVariablesSesion.Instancia.getConn) Then
                Return runProc
            End If
        End If
        ' The search runs on a task while DoEvents keeps the form's message loop alive. A faulted
        ' task is rethrown as its AggregateException, and runProc is replaced by the task's
        ' result.
        Dim vTarea = New Threading.Tasks.Task(Sub()
                                                  runProc = BuscarPunitoriosPendientes(fecha)
                                              End Sub)
        vTarea.Start()
        While vTarea.Status <> Threading.Tasks.TaskStatus.RanToCompletion
            Application.DoEvents()
            If vTarea.IsFaulted = True Then Throw vTarea.Exception
        End While
        Return runProc
    End Function
End Class
