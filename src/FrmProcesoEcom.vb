''' <summary>
''' Loads a file through the shared ClsProcesoEcom, shows its rows in a grid, totals the amounts,
''' and flags rows whose Asociado id is 0, then posts the rows at a chosen date inside a
''' transaction. The ProcesoEcom instance holds both the imported list and the transaction, so a
''' file must be selected before accepting. The accept button stays disabled until ActualizarDatos
''' finds no row with id 0. Those rows can be exported to a spreadsheet or dropped from the list,
''' after which totals and state are recomputed.
''' </summary>
Public Class FrmProcesoEcom
    Dim ProcesoEcom As New ClsProcesoEcom

    Sub New()

        InitializeComponent()
        ' Columns are defined at design time; without this the grid would add a column for every
        ' public property of the bound items.
        dgvDescEcom.AutoGenerateColumns = False
    End Sub
    Private Sub FrmProcesoEcom_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        modEstilos.ClsEstilo.AplicarEstilo(Me, modEntities.ClsVariablesSesion.Instancia)

        btnAceptar.Image = My.Resources.Resources.disk
        btnCancelar.Image = My.Resources.Resources.cross
        dtpFechaImputacion.Value = ProcesoEcom.LastDay()
        lblError.Visible = False
    End Sub

    Private Sub btnSeleArchivo_Click(sender As Object, e As EventArgs) Handles btnSeleArchivo.Click
        lblError.Text = ""
        ' Only ActualizarDatos enables Guardar again, once every member of the list is found.
        btnAceptar.Enabled = False
        Dim Progreso As New modFunciones.ClsLayout
        
        Try
            ProcesoEcom.ImportarArchivo(ProgressBar1, LbaDetalle)
            ' The bar is sized to the number of imported rows, and it is closed after the Try on
            ' both success and failure because exceptions are caught.
            Progreso.AbrirBarraProgreso(ProcesoEcom.lstArchivoEcom.Count, "Cargando datos...", ProgressBarStyle.Continuous)
            ' The grid is bound to the same list instance that ProcesarDisco later posts.
            dgvDescEcom.DataSource = ProcesoEcom.lstArchivoEcom

            ActualizarDatos()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        Progreso.CerrarBarraProgreso()
    End Sub

    Private Sub ActualizarDatos()
        ' On an empty list, the labels keep their previous text and the accept button stays
        ' disabled.
        If ProcesoEcom.lstArchivoEcom.Count > 0 Then

            Dim TotalCuota = ProcesoEcom.lstArchivoEcom.Sum(Function(l) l.cuota_soc)
            Dim TotalServicio = ProcesoEcom.lstArchivoEcom.Sum(Function(l) l.importe_servicio)

            ' {0:c} formats with the current culture's currency, e.g. rows of 1200.5 and 300.25
            ' give 1500.75 shown as currency.
            lblTotalCuota.Text = String.Format("Cuota Social: {0:c}", Math.Round(TotalCuota, 2))
            lblTotalServicios.Text = String.Format("Total Servicios: {0:c}", Math.Round(TotalServicio, 2))
            lblRegistros.Text = "Cantidad de Registros: " & ProcesoEcom.lstArchivoEcom.Count

            ' A row counts as not found when its Asociado id is 0, so every row must have a
            ' non-null Asociado.
            Dim lstSociosNoEncontrados = ProcesoEcom.lstArchivoEcom.Where(Function(l) l.Asociado.id = 0).ToList()

            If lstSociosNoEncontrados.Count > 0 Then

                lblError.Visible = True
                lblError.BackColor = Color.Red
                lblError.Text = "No se encontraron " & lstSociosNoEncontrados.Count & " Asociados"
                Dim msj = ""
                For Each ae In lstSociosNoEncontrados
                    msj &= ae.nombre & " " & ae.documento & vbCrLf
                Next
                ' The tooltip lists the name and document of each missing row, one per line.
                ToolTip1.SetToolTip(lblError, msj)
                ExportarNoEncontradosToolStripMenuItem.Enabled = True
                ' Pintar runs after binding, so the grid rows already exist to be coloured.
                Pintar()
            Else
                lblError.Visible = True
                lblError.BackColor = Color.Green
                lblError.Text = "El archivo se procesó con éxito."
                ExportarNoEncontradosToolStripMenuItem.Enabled = False

                btnAceptar.Enabled = True
            End If
        End If


    End Sub

    Private Sub Pintar()
        For Each r As DataGridViewRow In dgvDescEcom.Rows
            ' This cast assumes the grid is bound to a list of ArchivoEcom.
            Dim Archivo As ArchivoEcom = r.DataBoundItem
            If Archivo.Asociado.id = 0 Then
                r.DefaultCellStyle.BackColor = Color.Red
            End If
        Next

    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        ' Only a Yes answer continues; the confirmation shows the chosen posting date.
        If MessageBox.Show("¿Está seguro de que desea imputar el proceso al " & dtpFechaImputacion.Value & "?", "Atencion", MessageBoxButtons.YesNo) = DialogResult.Yes Then

        Else
            Return
        End If

        ' ValidateChildren returns False when any child control's validation cancels.
        If ValidateChildren() = False Then Return
        Dim ok = False
        ' The transaction starts before the Try so it can be committed only if ProcesarDisco
        ' finishes, or rolled back as one unit on any exception.
        ProcesoEcom.IniciarTrn()
        Try
            ' The form is disabled while the process runs to block further input, and Enabled is
            ' restored on both paths.
            Enabled = False
            ProcesoEcom.ProcesarDisco(dtpFechaImputacion.Value, ProgressBar1, LbaDetalle)

            ProcesoEcom.gettrn.Commit()
            ok = True
        Catch ex As Exception
            ProcesoEcom.gettrn.Rollback()
            MessageBox.Show(ex.Message)
            Enabled = True
        End Try

        Enabled = True
        If ok = True Then
            MessageBox.Show("La operacion se registró con éxito.", "Proceso Completado", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' The form closes only on success; on failure it stays open with the list intact so
            ' the user can retry.
            Me.Close()
        End If
    End Sub

    Private Sub QuitarSociosNoEncontradosToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles QuitarSociosNoEncontradosToolStripMenuItem.Click
        If MessageBox.Show("¿Esta seguro que desea quitar los descuentos que no existe la entidad?", "Atención", MessageBoxButtons.YesNo) = DialogResult.Yes Then

            ' Keeps only rows with a positive id and replaces the list, so the grid is rebound and
            ' ActualizarDatos can then enable the accept button.
            ProcesoEcom.lstArchivoEcom = ProcesoEcom.lstArchivoEcom.Where(
                Function(l)
                    Return l.Asociado.id > 0
                End Function).ToList()
            dgvDescEcom.DataSource = ProcesoEcom.lstArchivoEcom

            ActualizarDatos()

        End If


    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub

    Private Sub ExportarNoEncontradosToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExportarNoEncontradosToolStripMenuItem.Click
        Dim lstAExportar = ProcesoEcom.lstArchivoEcom.Where(Function(l) l.Asociado.id = 0).ToList()

        If lstAExportar.Count = 0 Then
            MessageBox.Show("No hay asociados sin cargar para exportar.", "Atención", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' This grid is never shown; it only feeds the spreadsheet export, with columns in export
        ' order.
        Dim dgv As New DataGridView

        dgv.Columns.Add("documento", "Documento")
        dgv.Columns.Add("nombre", "Nombre")
        dgv.Columns.Add("jurisdiccion", "Jurisdiccion")
        dgv.Columns.Add("clave_pres", "Clave Presupuestaria")
        dgv.Columns.Add("tipo_doc", "Tipo Doc.")
        dgv.Columns.Add("cuota_soc", "Cuota Social")
        dgv.Columns.Add("importe_servicio", "Importe Servicio")

        For Each al As ArchivoEcom In lstAExportar
            dgv.Rows.Add(al.documento, al.nombre, al.jurisdiccion, al.clave_pres, al.tipo_doc, al.cuota_soc, al.importe_servicio)
        Next

        Try
            ' Export errors are shown as a message instead of propagating.
            modFunciones.FuncUtiles.DataGridView2Excel(dgv)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub
End Class
