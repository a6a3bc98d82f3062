' Window that lists queued operations (ecom_alta rows) in a due-date range and lets the operator
' act on them. From here they can be sent through a client, written to a SUME import file, matched
' against that file's response, or have their state corrected by hand. Every action takes its
' targets from either the checked rows (Seleccionadas) or the current row (OperacionActual). It
' then works through EnvioEcom, ClsSumeArchivo, ClsAltaEcom or the item's RegistrarResultado, and
' finishes with Buscar, which reloads the grid from the database. Each reload rebinds
' EnvioEcom.lstOperaciones, resets the checkboxes, and recomputes row colors and the totals
' labels.
Imports System.Text
Imports modEntities
Imports modFunciones.FuncUtiles
Imports modEstilos.ClsEstilo

Public Class FrmEnvioMasivoEcom

    ''' <summary>
    ''' Holds the loaded list that the grid binds to and the counters of the last send. Buscar
    ''' refills it through Cargar, and btnEnviar_Click reads Enviadas, Fallidas, Rebotadas and
    ''' Cortado after Enviar.
    ''' </summary>
    Private EnvioEcom As New ClsEnvioEcom

    ''' <summary>
    ''' Turning off AutoGenerateColumns keeps the grid to its designer columns when a list is bound.
    ''' That includes the colSel checkbox column that Seleccionadas and MarcarTodas index by.
    ''' </summary>
    Public Sub New()

        ' Llamada necesaria para el Diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        dgvOperaciones.AutoGenerateColumns = False
    End Sub

    ''' <summary>
    ''' The date pickers must be set before Buscar runs, because Buscar reads them as the query
    ''' range.
    ''' </summary>
    Private Sub FrmEnvioMasivoEcom_Load(sender As Object, e As EventArgs) Handles Me.Load
        AplicarEstilo(Me, ClsVariablesSesion.Instancia)
        btnEnviar.Image = My.Resources.Resources.disk
        btnCerrar.Image = My.Resources.Resources.cross

        'Vencimientos del mes en curso y los dos siguientes.
        dtpDesde.Value = New Date(Date.Today.Year, Date.Today.Month, 1)
        ' Example: opened on 15 March, Desde becomes 1 March and Hasta is computed from 15 May.
        dtpHasta.Value = getUltimoDiaDelMes(Date.Today.AddMonths(2))
        ' Starts blank; Buscar only writes here when the result is empty, and a send writes its
        ' tally here.
        lblEstado.Text = ""

        ' Runs before the first search, so the configuration warning is visible even if the grid
        ' comes back empty.
        AvisarSiEstaApagado()

        Buscar()
    End Sub

    'Avisa al operador si USA_ECOM esta apagado o si el envio automatico al
    'facturar no esta activo.
    Private Sub AvisarSiEstaApagado()
        ' Three cases, checked in this order. UsaEcom off gives the red warning whatever
        ' CargaAutomatica says; on with automatic load hides the label; on without it shows the
        ' grey notice.
        If Not ClsEcomConfig.UsaEcom Then
            lblAvisoParametro.Visible = True
            lblAvisoParametro.ForeColor = Color.DarkRed
            lblAvisoParametro.Text = "USA_ECOM está apagado: la facturación no encola ninguna operación. Prendelo en Configuración antes de esperar movimientos acá."
        ElseIf ClsEcomConfig.CargaAutomatica Then
            lblAvisoParametro.Visible = False
        Else
            'Prendido sin carga automatica: se encolan pero hay que mandarlas
            'desde esta pantalla.
            lblAvisoParametro.Visible = True
            lblAvisoParametro.ForeColor = Color.DimGray
            lblAvisoParametro.Text = "El envío automático al facturar está apagado. Las operaciones se encolan igual y se envían desde acá."
        End If
    End Sub

    'Arma la grilla desde la base de datos.
    Private Sub Buscar()
        Cursor = Cursors.WaitCursor
        Try
            ' Filters, in order: the date-only range (.Date drops the picker's time), the
            ' jurisdiction converted from the text box by ecom_alta.JurisdiccionEcom, the
            ' only-errors flag and the show-all flag. Any exception from loading or converting
            ' goes to the Catch and is shown as a message box.
            EnvioEcom.Cargar(dtpDesde.Value.Date, dtpHasta.Value.Date, ecom_alta.JurisdiccionEcom(txtJurisdiccion.Text), chkSoloErrores.Checked, chkTodas.Checked)
            RefrescarGrilla()

            ' An empty result is reported only through the status label; a non-empty result leaves
            ' whatever status text was already there.
            If EnvioEcom.lstOperaciones.Count = 0 Then
                lblEstado.ForeColor = Color.DarkRed
                lblEstado.Text = "No hay operaciones con estos filtros. Probá marcar 'Ver todas' o usá 'Revisar factura…' para saber por qué una venta no se encoló."
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs even when Cargar throws, so the wait cursor never stays on.
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub RefrescarGrilla()
        ' Setting DataSource to Nothing first forces a rebind even when lstOperaciones is the same
        ' list object as before, so the rows reflect the reloaded contents.
        dgvOperaciones.DataSource = Nothing
        dgvOperaciones.DataSource = EnvioEcom.lstOperaciones

        'Las enviables arrancan marcadas.
        MarcarTodas(True)

        ' Coloring and totals come after the checkboxes are set, because the totals are computed
        ' from the checked rows.
        Pintar()
        ActualizarTotales()
    End Sub

    'Color de la fila segun el estado, para leer el lote de un vistazo.
    Private Sub Pintar()
        ' States not listed, such as PENDIENTE, keep the default background. Rows whose bound item
        ' is not an ecom_alta are skipped.
        For Each fila As DataGridViewRow In dgvOperaciones.Rows
            Dim op As ecom_alta = TryCast(fila.DataBoundItem, ecom_alta)
            If op Is Nothing Then Continue For

            Select Case op.estado
                Case "ERROR"
                    fila.DefaultCellStyle.BackColor = Color.MistyRose
                Case "REBOTADA"
                    fila.DefaultCellStyle.BackColor = Color.LightGoldenrodYellow
                Case "MANUAL"
                    fila.DefaultCellStyle.BackColor = Color.Gainsboro
                Case "EN ARCHIVO"
                    fila.DefaultCellStyle.BackColor = Color.LightCyan
                Case "ENVIADA"
                    fila.DefaultCellStyle.BackColor = Color.Honeydew
            End Select
        Next
    End Sub

    Private Sub ActualizarTotales()
        ' Example: 3 of 10 rows checked, with cuota amounts 100, 50.5 and 25, gives
        ' "Seleccionadas: 3 de 10" and a cuota total of 175.5. That total is shown in the current
        ' culture's currency format.
        Dim sel = Seleccionadas()
        lblRegistros.Text = "Seleccionadas: " & sel.Count & " de " & EnvioEcom.lstOperaciones.Count

        ' With nothing checked, both totals show a dash instead of a zero amount.
        If sel.Count > 0 Then
            Dim totalCuota = sel.Sum(Function(o) o.v_ImporteCuota)
            Dim total = sel.Sum(Function(o) o.v_ImporteTotal)
            lblTotalCuota.Text = String.Format("Total cuotas: {0:c}", Math.Round(totalCuota, 2))
            lblTotalGeneral.Text = String.Format("Total operaciones: {0:c}", Math.Round(total, 2))
        Else
            lblTotalCuota.Text = "Total cuotas: -"
            lblTotalGeneral.Text = "Total operaciones: -"
        End If
    End Sub

    Private Function Seleccionadas() As List(Of ecom_alta)
        Dim sel As New List(Of ecom_alta)
        For Each fila As DataGridViewRow In dgvOperaciones.Rows
            ' A checkbox cell that was never set holds Nothing; If(..., False) treats it as
            ' unchecked before the cast to Boolean.
            If CType(If(fila.Cells(colSel.Index).Value, False), Boolean) Then
                Dim op As ecom_alta = TryCast(fila.DataBoundItem, ecom_alta)
                If op IsNot Nothing Then sel.Add(op)
            End If
        Next
        ' Returns the bound row objects themselves, in grid order, so callers act on the same
        ' items the grid shows.
        Return sel
    End Function

    'Marca o desmarca todas las que son enviables.
    Private Sub MarcarTodas(valor As Boolean)
        For Each fila As DataGridViewRow In dgvOperaciones.Rows
            Dim op As ecom_alta = TryCast(fila.DataBoundItem, ecom_alta)
            ' A row ends up checked only when valor is True and its item is an enviable ecom_alta.
            ' Passing False unchecks every row, enviable or not.
            fila.Cells(colSel.Index).Value = (valor AndAlso op IsNot Nothing AndAlso op.v_EsEnviable)
        Next
    End Sub

    ''' <summary>
    ''' Totals are refreshed explicitly after the bulk change of checkbox values.
    ''' </summary>
    Private Sub mnuMarcarTodas_Click(sender As Object, e As EventArgs) Handles mnuMarcarTodas.Click
        MarcarTodas(True)
        ActualizarTotales()
    End Sub

    Private Sub mnuDesmarcarTodas_Click(sender As Object, e As EventArgs) Handles mnuDesmarcarTodas.Click
        MarcarTodas(False)
        ActualizarTotales()
    End Sub

    Private Sub dgvOperaciones_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles dgvOperaciones.CellValueChanged
        ' Only checkbox changes on data rows (RowIndex 0 or above) affect the selection totals.
        If e.RowIndex >= 0 AndAlso e.ColumnIndex = colSel.Index Then
            ActualizarTotales()
        End If
    End Sub

    Private Sub dgvOperaciones_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles dgvOperaciones.CurrentCellDirtyStateChanged
        'Para que el tilde del check se confirme con un solo click.
        If dgvOperaciones.IsCurrentCellDirty Then
            ' Without this commit, a checkbox click stays a pending edit and CellValueChanged
            ' waits until the cell loses focus. The totals would then lag one click behind.
            dgvOperaciones.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        ' Re-runs the query with whatever the filter controls hold now.
        Buscar()
    End Sub

    Private Sub mnuConfigurar_Click(sender As Object, e As EventArgs) Handles mnuConfigurar.Click
        ' The dialog is modal, so the warning refresh below runs only after it closes; the grid
        ' itself is not reloaded.
        Using dlg As New DlgCredencialesEcom
            dlg.ShowDialog(Me)
        End Using
        'Quizas acaba de encender USA_ECOM: que lo muestre antes del proximo buscar.
        AvisarSiEstaApagado()
    End Sub

    Private Sub mnuPrueba_Click(sender As Object, e As EventArgs) Handles mnuPrueba.Click
        ' Modal test dialog; nothing on this form is refreshed afterwards.
        Using dlg As New DlgPruebaEcom
            dlg.ShowDialog(Me)
        End Using
    End Sub

    'Corrige el flag a mano: el operador la cargo sin pasar por nosotros.
    Private Sub mnuMarcarManual_Click(sender As Object, e As EventArgs) Handles mnuMarcarManual.Click
        ' Checked rows take priority, and the current row is used only when nothing is checked.
        ' Unlike sending, non-enviable rows are not filtered out here.
        Dim lst = Seleccionadas()
        If lst.Count = 0 Then
            Dim op = OperacionActual()
            If op IsNot Nothing Then lst.Add(op)
        End If
        If lst.Count = 0 Then
            MessageBox.Show("Marcá o posicionate sobre las operaciones a registrar.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim msg = "Marcar " & lst.Count & " operación/es como YA CARGADAS a mano en ECOM." & vbCrLf & vbCrLf &
            "No se envía nada: sólo se registra para que el sistema no las vuelva a intentar. Usalo únicamente si ya las cargaste vos en el portal."
        ' The default button is No, so pressing Enter cancels.
        If MessageBox.Show(msg, "Cargada a mano", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Exit Sub

        ' The user name and a timestamp to the minute go into the note stored with each operation.
        Dim usuario = ClsVariablesSesion.Instancia.Usuario.nombre
        Dim errores = 0
        ' Each operation is written on its own, and a failure only bumps the counter while the
        ' loop carries on. A partial run can leave some marked and some not, and only the count of
        ' failures is reported.
        For Each op In lst
            Try
                op.RegistrarResultado("MANUAL", "Cargada a mano en ECOM por " & usuario & " el " & Now.ToString("dd/MM/yyyy HH:mm") & ".", ClsVariablesSesion.Instancia.getConn)
            Catch
                errores += 1
            End Try
        Next
        If errores > 0 Then
            MessageBox.Show("No se pudieron marcar " & errores & " operación/es.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        ' Reloads in every case, so the grid shows the states actually stored.
        Buscar()
    End Sub

    'La trae de vuelta a la cola para poder enviarla.
    Private Sub mnuVolverPendiente_Click(sender As Object, e As EventArgs) Handles mnuVolverPendiente.Click
        ' Acts only on the current row, never on the checked set.
        Dim op = OperacionActual()
        If op Is Nothing Then Exit Sub

        ' Only ENVIADA is refused outright; MANUAL, ERROR, REBOTADA and EN ARCHIVO can go back to
        ' pending after confirmation.
        If op.estado = "ENVIADA" Then
            MessageBox.Show("Esta operación ya se envió a ECOM desde el sistema. Volverla a pendiente la cargaría dos veces.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If MessageBox.Show("Volver la operación a PENDIENTE para poder enviarla." & vbCrLf & vbCrLf &
            "Asegurate de que NO esté cargada en ECOM, o se duplica.", "Volver a pendiente",
            MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
            Try
                'Si estaba "EN ARCHIVO", cierra su linea abierta del archivo SUME
                'anotando que se volvio a pendiente a mano.
                If op.estado = "EN ARCHIVO" Then
                    ' The file line is closed before the state changes. If this throws,
                    ' RegistrarResultado is skipped and the operation stays EN ARCHIVO.
                    ClsSumeArchivo.CerrarLineaAbierta(op.id, "Vuelta a pendiente a mano por " & ClsVariablesSesion.Instancia.Usuario.nombre & " el " & Now.ToString("dd/MM/yyyy HH:mm") & ".")
                End If
                ' Stores PENDIENTE with an empty note through the session connection.
                op.RegistrarResultado("PENDIENTE", "", ClsVariablesSesion.Instancia.getConn)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            ' Reloads only when the operator confirmed, whether the update succeeded or not.
            Buscar()
        End If
    End Sub

    'Encola las ventas en cuenta corriente sin informar del rango de
    'vencimientos. No envia nada.
    Private Sub mnuSinInformar_Click(sender As Object, e As EventArgs) Handles mnuSinInformar.Click
        ' .Date drops the time part, so the comparison with Date.Today below is by day.
        Dim desde = dtpDesde.Value.Date
        Dim hasta = dtpHasta.Value.Date
        ' An inverted range is rejected before any prompt or queueing.
        If hasta < desde Then
            MessageBox.Show("El rango de fechas está invertido.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim msg = "Buscar ventas en cuenta corriente sin informar, con primer vencimiento entre " &
            desde.ToShortDateString() & " y " & hasta.ToShortDateString() & "." & vbCrLf & vbCrLf &
            "Sólo se encolan: no se envía nada a ECOM."
        ' Any 'desde' before today adds the warning paragraph and switches the prompt icon to
        ' Warning. Example: desde yesterday and hasta next month still proceeds on Yes, only with
        ' the louder prompt.
        If desde < Date.Today Then
            msg &= vbCrLf & vbCrLf & "ATENCIÓN: el rango incluye vencimientos ya pasados. Esos descuentos probablemente ya se hicieron y volver a informarlos a ECOM los duplicaría. Salvo que sepas lo que estás haciendo, poné el 'desde' de hoy en adelante."
        End If

        If MessageBox.Show(msg, "Recuperar sin informar", MessageBoxButtons.YesNo,
            If(desde < Date.Today, MessageBoxIcon.Warning, MessageBoxIcon.Question),
            MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Exit Sub

        ' Disabling the whole form blocks other actions while EncolarSinInformar runs and reports
        ' progress through ProgressBar1 and LbaDetalle.
        Enabled = False
        Cursor = Cursors.WaitCursor
        Dim resultado As String
        Try
            resultado = ClsAltaEcom.EncolarSinInformar(desde, hasta, ProgressBar1, LbaDetalle)
        Catch ex As Exception
            ' An exception becomes the text of the result box rather than a separate error dialog,
            ' so the grid is still reloaded afterwards.
            resultado = "Se interrumpió: " & ex.Message
        Finally
            Enabled = True
            Cursor = Cursors.Default
        End Try
        MessageBox.Show(resultado, "Recuperar sin informar", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Buscar()
    End Sub

    'Diagnostico de una factura: le pasas el id y te dice si se encolo y que
    'la frena.
    Private Sub mnuRevisarFactura_Click(sender As Object, e As EventArgs) Handles mnuRevisarFactura.Click
        ' InputBox returns an empty string when cancelled, which the Trim check turns into a quiet
        ' exit.
        Dim txt = InputBox("Id de la factura a revisar (columna id de la tabla factura):", "Revisar factura", "")
        If txt.Trim = "" Then Exit Sub
        ' Text that passes IsNumeric but does not fit an Integer makes CInt throw inside the Try
        ' below, and that exception text becomes the report.
        If Not IsNumeric(txt) Then
            MessageBox.Show("Ingresá el id numérico de la factura.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Cursor = Cursors.WaitCursor
        Dim reporte As String
        Try
            reporte = ClsAltaEcom.Diagnosticar(CInt(txt))
        Catch ex As Exception
            ' The full exception text, stack trace included, goes into the report window instead
            ' of a message box.
            reporte = ex.ToString
        Finally
            Cursor = Cursors.Default
        End Try
        ' Same read-only, non-wrapping monospaced layout as MostrarTexto, only larger, so the
        ' report's columns stay aligned.
        Using dlg As New Form
            dlg.Text = "Diagnóstico de la factura"
            dlg.StartPosition = FormStartPosition.CenterParent
            dlg.ClientSize = New Size(700, 500)
            Dim tb As New TextBox With {
                .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both,
                .WordWrap = False, .Dock = DockStyle.Fill, .Font = New Font("Consolas", 8.25),
                .Text = reporte
            }
            dlg.Controls.Add(tb)
            AplicarEstilo(dlg, ClsVariablesSesion.Instancia)
            dlg.ShowDialog(Me)
        End Using
    End Sub

    'Simula el alta de la operacion seleccionada sin confirmarla en ECOM.
    Private Sub mnuSimular_Click(sender As Object, e As EventArgs) Handles mnuSimular.Click
        ' Simulation works on one operation, the current row; checked rows are ignored.
        Dim op = OperacionActual()
        If op Is Nothing Then
            MessageBox.Show("Posicionate sobre una operación de la grilla para simularla, o usá Configuración > Probar conexión.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' When CrearCliente returns Nothing, the action ends here without a message from this
        ' form.
        Dim cliente = ClsEcomConfig.CrearCliente(True)
        If cliente Is Nothing Then Exit Sub

        Cursor = Cursors.WaitCursor
        Enabled = False
        Try
            ' The simulation result is shown through its ToString; nothing on the operation is
            ' written from this form.
            Dim sim = cliente.SimularAlta(op)
            Using dlg As New Form
                dlg.Text = "Simulación — NO se cargó nada en ECOM"
                dlg.StartPosition = FormStartPosition.CenterParent
                dlg.ClientSize = New Size(650, 460)
                Dim tb As New TextBox With {
                    .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both,
                    .WordWrap = False, .Dock = DockStyle.Fill, .Font = New Font("Consolas", 8.25),
                    .Text = sim.ToString()
                }
                dlg.Controls.Add(tb)
                AplicarEstilo(dlg, ClsVariablesSesion.Instancia)
                dlg.ShowDialog(Me)
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Re-enabled in Finally, so a failed simulation does not leave the window locked.
            Enabled = True
            Cursor = Cursors.Default
        End Try
    End Sub

    'Consulta el cupo que ECOM le calcula al asociado de la operacion
    'seleccionada, en la jurisdiccion de la operacion.
    Private Sub mnuCupo_Click(sender As Object, e As EventArgs) Handles mnuCupo.Click
        Dim op = OperacionActual()
        If op Is Nothing Then
            MessageBox.Show("Seleccione una operación para consultar el cupo del asociado.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim cliente = ClsEcomConfig.CrearCliente(True)
        If cliente Is Nothing Then Exit Sub

        Cursor = Cursors.WaitCursor
        Try
            ' Queried with the operation's own document number, document type and jurisdiction,
            ' not the jurisdiction typed in the search filter.
            Dim cupo = cliente.ObtenerCupo(op.dni, op.tipo_doc, op.jurisdiccion)
            MessageBox.Show(op.nya & " (" & op.v_Documento & ")" & vbCrLf & vbCrLf & cupo.ToString(), "Cupo en ECOM", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    'La operacion de la fila seleccionada en la grilla, si la hay.
    Private Function OperacionActual() As ecom_alta
        ' CurrentRow is Nothing when the grid has no rows, and a row whose bound item is not an
        ' ecom_alta also yields Nothing through TryCast.
        If dgvOperaciones.CurrentRow Is Nothing Then Return Nothing
        Return TryCast(dgvOperaciones.CurrentRow.DataBoundItem, ecom_alta)
    End Function

    '######################## ENVIO ##########################################

    Private Sub btnEnviar_Click(sender As Object, e As EventArgs) Handles mnuEnviar.Click, btnEnviar.Click
        'Marcadas Y enviables.
        Dim lst = Seleccionadas().Where(Function(o) o.v_EsEnviable).ToList()
        ' Checked rows that are not enviable are dropped silently, so the count in the prompt can
        ' be lower than the "Seleccionadas" label.
        If lst.Count = 0 Then
            MessageBox.Show("No hay operaciones seleccionadas.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        If MessageBox.Show("¿Enviar " & lst.Count & " operación/es a ECOM?" & vbCrLf & vbCrLf &
            "Las que se carguen quedan registradas y no se vuelven a enviar.", "Atención", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub

        ' The client is created only after the operator confirms; Nothing ends the action here.
        Dim cliente = ClsEcomConfig.CrearCliente(True)
        If cliente Is Nothing Then Exit Sub

        Enabled = False
        Cursor = Cursors.WaitCursor
        Dim resumen As String = ""
        Try
            ' Enviar gets the filtered list and the progress controls and returns the summary
            ' text. The EnvioEcom counters are read below even when it throws.
            resumen = EnvioEcom.Enviar(cliente, lst, ProgressBar1, LbaDetalle)
        Catch ex As Exception
            resumen = "El envío se interrumpió: " & ex.Message
        Finally
            Enabled = True
            Cursor = Cursors.Default
        End Try

        ' Red when anything failed or bounced, green otherwise. Example: 8 sent, 0 errors and 1
        ' bounced gives red.
        lblEstado.ForeColor = If(EnvioEcom.Fallidas > 0 OrElse EnvioEcom.Rebotadas > 0, Color.DarkRed, Color.Green)
        lblEstado.Text = "Enviadas: " & EnvioEcom.Enviadas & " | Con error: " & EnvioEcom.Fallidas & " | Rebotadas: " & EnvioEcom.Rebotadas

        ' Cortado picks the warning icon for the summary box.
        MessageBox.Show(resumen, "Envío a ECOM", MessageBoxButtons.OK,
            If(EnvioEcom.Cortado, MessageBoxIcon.Warning, MessageBoxIcon.Information))

        ' When rows remain, the reload leaves lblEstado alone, so the send tally stays visible. It
        ' is replaced only by the empty-result message.
        Buscar()
    End Sub

    '######################## ARCHIVO SUME ######################################

    Private Sub mnuSumeGenerar_Click(sender As Object, e As EventArgs) Handles mnuSumeGenerar.Click
        ' Same enviable filter as sending, so non-enviable checked rows never reach the file.
        Dim lst = Seleccionadas().Where(Function(o) o.v_EsEnviable).ToList()
        If lst.Count = 0 Then
            MessageBox.Show("No hay operaciones enviables seleccionadas.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim nombre As String
        Using dlg As New SaveFileDialog
            dlg.Filter = "Archivo CSV (*.csv)|*.csv"
            ' Suggested name joins EntidadSume and the current time in yyyyMMdd_HHmm form, so
            ' files from different minutes do not collide.
            dlg.FileName = "SUME_" & ClsEcomConfig.EntidadSume & "_" & Now.ToString("yyyyMMdd_HHmm") & ".csv"
            dlg.Title = "Archivo de importación para SUME"
            ' Cancelling the save dialog exits before any confirmation or file write.
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            nombre = dlg.FileName
        End Using

        If MessageBox.Show("Generar el archivo SUME con " & lst.Count & " operación/es." & vbCrLf & vbCrLf &
            "Quedan marcadas EN ARCHIVO: después de subirlo a ECOM importá la respuesta para dejarlas enviadas o con error.",
            "Archivo SUME", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub

        Dim reporte As String
        Cursor = Cursors.WaitCursor
        Try
            ' If Generar throws, the Catch resets the cursor itself, because Exit Sub skips the
            ' reset after the block. No reload happens in that case.
            reporte = ClsSumeArchivo.Generar(lst, nombre).ToString()
        Catch ex As Exception
            Cursor = Cursors.Default
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
        Cursor = Cursors.Default

        MostrarTexto("Archivo SUME", reporte)
        Buscar()
    End Sub

    Private Sub mnuSumeImportar_Click(sender As Object, e As EventArgs) Handles mnuSumeImportar.Click
        Dim nombre As String
        Using dlg As New OpenFileDialog
            dlg.Filter = "Respuesta de SUME (*.csv;*.txt)|*.csv;*.txt|Todos los archivos (*.*)|*.*"
            dlg.Title = "Respuesta de ECOM (SUME)"
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            nombre = dlg.FileName
        End Using

        Dim resumen As ClsSumeRespuesta
        Cursor = Cursors.WaitCursor
        Try
            ' Same failure handling as generation: the cursor is reset in the Catch and the grid
            ' is not reloaded.
            resumen = ClsSumeArchivo.ImportarRespuesta(nombre)
        Catch ex As Exception
            Cursor = Cursors.Default
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
        Cursor = Cursors.Default

        MostrarTexto("Respuesta de SUME", resumen.ToString())

        'Las que la respuesta no menciona solo se dan por aceptadas si el
        'operador lo confirma.
        If resumen.SinRespuesta > 0 Then
            ' resumen.Archivos lists the files the response refers to. Each one is confirmed
            ' separately, and the returned counts are summed for the message.
            If MessageBox.Show("La respuesta no menciona " & resumen.SinRespuesta & " operación/es de " &
                String.Join(", ", resumen.Archivos) & "." & vbCrLf & vbCrLf &
                "Si ECOM informa solo los rechazos, esas entraron. ¿Darlas por aceptadas?" & vbCrLf &
                "(Si no estás seguro, respondé No: se puede hacer después desde Archivo SUME.)",
                "Sin respuesta", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                Dim confirmadas As Integer = 0
                For Each archivo In resumen.Archivos
                    confirmadas += ClsSumeArchivo.ConfirmarSinRespuesta(archivo)
                Next
                MessageBox.Show(confirmadas & " operación/es quedaron ENVIADA.", "Sin respuesta", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
        ' Reloads whether or not the operator confirmed the unanswered ones.
        Buscar()
    End Sub

    'Cierra, por decision del operador, un archivo cuya respuesta se perdio.
    Private Sub mnuSumeConfirmar_Click(sender As Object, e As EventArgs) Handles mnuSumeConfirmar.Click
        Dim archivos As Dictionary(Of String, Integer)
        Try
            ' Maps each file name to how many of its operations are still waiting for a response.
            archivos = ClsSumeArchivo.ArchivosSinResolver()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try
        If archivos.Count = 0 Then
            MessageBox.Show("No hay archivos SUME esperando respuesta.", "Archivo SUME", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' Keys are copied to a list so the 1-based number the operator types maps to a fixed
        ' position. Example: with two files, entering 2 selects lstArchivos(1).
        Dim lstArchivos = archivos.Keys.ToList()
        Dim detalle As New StringBuilder()
        For i As Integer = 0 To lstArchivos.Count - 1
            detalle.AppendLine((i + 1) & ") " & lstArchivos(i) & "  (" & archivos(lstArchivos(i)) & " sin respuesta)")
        Next

        Dim seleccionado As Integer
        Dim txt = InputBox("Archivos esperando respuesta:" & vbCrLf & detalle.ToString() & vbCrLf &
            "Número del archivo a dar por aceptado:", "Archivo SUME", If(lstArchivos.Count = 1, "1", ""))
        ' Cancel, non-numeric text or an out-of-range number all exit without a message.
        If Not Integer.TryParse(txt.Trim(), seleccionado) OrElse seleccionado < 1 OrElse seleccionado > lstArchivos.Count Then Exit Sub

        Dim archivo = lstArchivos(seleccionado - 1)
        ' The default button is No, since this marks every unanswered operation of the file as
        ' ENVIADA.
        If MessageBox.Show("Dar por ACEPTADAS en ECOM las " & archivos(archivo) & " operación/es de " & archivo & " que siguen sin respuesta." & vbCrLf & vbCrLf &
            "Antes volvé a pendiente las que ECOM rechazó, o quedan como enviadas.",
            "Archivo SUME", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Exit Sub

        Try
            MessageBox.Show(ClsSumeArchivo.ConfirmarSinRespuesta(archivo) & " operación/es quedaron ENVIADA.", "Archivo SUME", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Buscar()
    End Sub

    'Ventana chica que muestra un reporte en monoespaciado.
    Private Sub MostrarTexto(titulo As String, texto As String)
        ' Shared by the SUME generation and response imports; Using disposes the form once it
        ' closes.
        Using dlg As New Form
            dlg.Text = titulo
            dlg.StartPosition = FormStartPosition.CenterParent
            dlg.ClientSize = New Size(650, 420)
            Dim tb As New TextBox With {
                .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both,
                .WordWrap = False, .Dock = DockStyle.Fill, .Font = New Font("Consolas", 8.25),
                .Text = texto
            }
            dlg.Controls.Add(tb)
            AplicarEstilo(dlg, ClsVariablesSesion.Instancia)
            dlg.ShowDialog(Me)
        End Using
    End Sub

    '###########################################################################

    Private Sub mnuExportar_Click(sender As Object, e As EventArgs) Handles mnuExportar.Click
        ' Checks the grid rows themselves, so a filter that returned nothing blocks the export.
        If dgvOperaciones.Rows.Count = 0 Then
            MessageBox.Show("No hay nada para exportar.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Try
            ' Any failure from DataGridView2Excel is reported in a message box and leaves the grid
            ' as it was.
            DataGridView2Excel(dgvOperaciones)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) Handles btnCerrar.Click
        Me.Close()
    End Sub
End Class
