<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmProcesoEcom
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DescuentoDataGridViewCellStyle As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmProcesoEcom))
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dtpFechaImputacion = New System.Windows.Forms.DateTimePicker()
        Me.LbaDetalle = New System.Windows.Forms.Label()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.btnSeleArchivo = New System.Windows.Forms.Button()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.dgvDescEcom = New System.Windows.Forms.DataGridView()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.QuitarSociosNoEncontradosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportarNoEncontradosToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblTotalCuota = New System.Windows.Forms.Label()
        Me.lblTotalServicios = New System.Windows.Forms.Label()
        Me.lblRegistros = New System.Windows.Forms.Label()
        Me.lblError = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.vAsociadoDataGridViewCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DocumentoDataGridViewCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CuotaDataGridViewCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DescuentoDataGridViewCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.dgvDescEcom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnAceptar
        '
        Me.btnAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAceptar.Enabled = False
        Me.btnAceptar.Location = New System.Drawing.Point(332, 495)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(86, 23)
        Me.btnAceptar.TabIndex = 18
        Me.btnAceptar.Text = "Guardar"
        Me.btnAceptar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(112, 71)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 13)
        Me.Label3.TabIndex = 21
        Me.Label3.Text = "terminado"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 71)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(52, 13)
        Me.Label2.TabIndex = 20
        Me.Label2.Text = "Progreso:"
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(329, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(92, 13)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Fecha Imputacion"
        '
        'dtpFechaImputacion
        '
        Me.dtpFechaImputacion.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpFechaImputacion.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFechaImputacion.Location = New System.Drawing.Point(427, 10)
        Me.dtpFechaImputacion.Name = "dtpFechaImputacion"
        Me.dtpFechaImputacion.Size = New System.Drawing.Size(87, 20)
        Me.dtpFechaImputacion.TabIndex = 16
        '
        'LbaDetalle
        '
        Me.LbaDetalle.AutoSize = True
        Me.LbaDetalle.Location = New System.Drawing.Point(73, 71)
        Me.LbaDetalle.Name = "LbaDetalle"
        Me.LbaDetalle.Size = New System.Drawing.Size(33, 13)
        Me.LbaDetalle.TabIndex = 19
        Me.LbaDetalle.Text = "000%"
        '
        'btnCancelar
        '
        Me.btnCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelar.Location = New System.Drawing.Point(426, 495)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(86, 23)
        Me.btnCancelar.TabIndex = 15
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'btnSeleArchivo
        '
        Me.btnSeleArchivo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSeleArchivo.Location = New System.Drawing.Point(394, 74)
        Me.btnSeleArchivo.Name = "btnSeleArchivo"
        Me.btnSeleArchivo.Size = New System.Drawing.Size(120, 23)
        Me.btnSeleArchivo.TabIndex = 14
        Me.btnSeleArchivo.Text = "Seleccionar Archivo"
        Me.btnSeleArchivo.UseVisualStyleBackColor = True
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(5, 45)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(509, 23)
        Me.ProgressBar1.TabIndex = 13
        '
        'dgvDescEcom
        '
        Me.dgvDescEcom.AllowUserToAddRows = False
        Me.dgvDescEcom.AllowUserToDeleteRows = False
        Me.dgvDescEcom.AllowUserToOrderColumns = True
        Me.dgvDescEcom.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvDescEcom.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvDescEcom.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.vAsociadoDataGridViewCol, Me.DocumentoDataGridViewCol, Me.CuotaDataGridViewCol, Me.DescuentoDataGridViewCol})
        Me.dgvDescEcom.ContextMenuStrip = Me.ContextMenuStrip1
        Me.dgvDescEcom.Location = New System.Drawing.Point(5, 103)
        Me.dgvDescEcom.Name = "dgvDescEcom"
        Me.dgvDescEcom.ReadOnly = True
        Me.dgvDescEcom.RowHeadersVisible = False
        Me.dgvDescEcom.Size = New System.Drawing.Size(516, 346)
        Me.dgvDescEcom.TabIndex = 22
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.QuitarSociosNoEncontradosToolStripMenuItem, Me.ExportarNoEncontradosToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(231, 48)
        '
        'QuitarSociosNoEncontradosToolStripMenuItem
        '
        Me.QuitarSociosNoEncontradosToolStripMenuItem.Name = "QuitarSociosNoEncontradosToolStripMenuItem"
        Me.QuitarSociosNoEncontradosToolStripMenuItem.Size = New System.Drawing.Size(230, 22)
        Me.QuitarSociosNoEncontradosToolStripMenuItem.Text = "Quitar Socios no encontrados"
        '
        'ExportarNoEncontradosToolStripMenuItem
        '
        Me.ExportarNoEncontradosToolStripMenuItem.Name = "ExportarNoEncontradosToolStripMenuItem"
        Me.ExportarNoEncontradosToolStripMenuItem.Size = New System.Drawing.Size(230, 22)
        Me.ExportarNoEncontradosToolStripMenuItem.Text = "Exportar Socios no encontrados a Excel"
        Me.ExportarNoEncontradosToolStripMenuItem.Enabled = False
        '
        'lblTotalCuota
        '
        Me.lblTotalCuota.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblTotalCuota.AutoSize = True
        Me.lblTotalCuota.Location = New System.Drawing.Point(12, 476)
        Me.lblTotalCuota.Name = "lblTotalCuota"
        Me.lblTotalCuota.Size = New System.Drawing.Size(79, 13)
        Me.lblTotalCuota.TabIndex = 23
        Me.lblTotalCuota.Text = "Cuota Social: 0"
        '
        'lblTotalServicios
        '
        Me.lblTotalServicios.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblTotalServicios.AutoSize = True
        Me.lblTotalServicios.Location = New System.Drawing.Point(12, 495)
        Me.lblTotalServicios.Name = "lblTotalServicios"
        Me.lblTotalServicios.Size = New System.Drawing.Size(89, 13)
        Me.lblTotalServicios.TabIndex = 24
        Me.lblTotalServicios.Text = "Total Servicios: 0"
        '
        'lblRegistros
        '
        Me.lblRegistros.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblRegistros.AutoSize = True
        Me.lblRegistros.Location = New System.Drawing.Point(12, 458)
        Me.lblRegistros.Name = "lblRegistros"
        Me.lblRegistros.Size = New System.Drawing.Size(123, 13)
        Me.lblRegistros.TabIndex = 25
        Me.lblRegistros.Text = "Cantidad de Registros: 0"
        '
        'lblError
        '
        Me.lblError.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblError.Location = New System.Drawing.Point(220, 452)
        Me.lblError.Name = "lblError"
        Me.lblError.Size = New System.Drawing.Size(301, 24)
        Me.lblError.TabIndex = 26
        Me.lblError.Text = "Error"
        Me.lblError.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'vAsociadoDataGridViewCol
        '
        Me.vAsociadoDataGridViewCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.vAsociadoDataGridViewCol.DataPropertyName = "vAsociado"
        Me.vAsociadoDataGridViewCol.HeaderText = "Asociado"
        Me.vAsociadoDataGridViewCol.Name = "vAsociadoDataGridViewCol"
        Me.vAsociadoDataGridViewCol.ReadOnly = True
        '
        'DocumentoDataGridViewCol
        '
        Me.DocumentoDataGridViewCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DocumentoDataGridViewCol.DataPropertyName = "documento"
        Me.DocumentoDataGridViewCol.HeaderText = "Documento"
        Me.DocumentoDataGridViewCol.Name = "DocumentoDataGridViewCol"
        Me.DocumentoDataGridViewCol.ReadOnly = True
        Me.DocumentoDataGridViewCol.Width = 87
        '
        'CuotaDataGridViewCol
        '
        Me.CuotaDataGridViewCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.CuotaDataGridViewCol.DataPropertyName = "cuota_soc"
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle1.Format = "C2"
        DataGridViewCellStyle1.NullValue = Nothing
        Me.CuotaDataGridViewCol.DefaultCellStyle = DataGridViewCellStyle1
        Me.CuotaDataGridViewCol.HeaderText = "CuotaSocial"
        Me.CuotaDataGridViewCol.Name = "CuotaDataGridViewCol"
        Me.CuotaDataGridViewCol.ReadOnly = True
        Me.CuotaDataGridViewCol.Width = 89
        '
        'DescuentoDataGridViewCol
        '
        Me.DescuentoDataGridViewCol.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DescuentoDataGridViewCol.DataPropertyName = "importe_servicio"
        DescuentoDataGridViewCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DescuentoDataGridViewCellStyle.Format = "C2"
        DescuentoDataGridViewCellStyle.NullValue = Nothing
        Me.DescuentoDataGridViewCol.DefaultCellStyle = DescuentoDataGridViewCellStyle
        Me.DescuentoDataGridViewCol.HeaderText = "Descuento"
        Me.DescuentoDataGridViewCol.Name = "DescuentoDataGridViewCol"
        Me.DescuentoDataGridViewCol.ReadOnly = True
        Me.DescuentoDataGridViewCol.Width = 84
        '
        'FrmProcesoEcom
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(526, 524)
        Me.Controls.Add(Me.lblError)
        Me.Controls.Add(Me.lblRegistros)
        Me.Controls.Add(Me.lblTotalServicios)
        Me.Controls.Add(Me.lblTotalCuota)
        Me.Controls.Add(Me.dgvDescEcom)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.dtpFechaImputacion)
        Me.Controls.Add(Me.LbaDetalle)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnSeleArchivo)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmProcesoEcom"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Incorporacion de descuentos de Ecom"
        CType(Me.dgvDescEcom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnAceptar As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents dtpFechaImputacion As DateTimePicker
    Friend WithEvents LbaDetalle As Label
    Friend WithEvents btnCancelar As Button
    Friend WithEvents btnSeleArchivo As Button
    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents dgvDescEcom As DataGridView
    Friend WithEvents lblTotalCuota As Label
    Friend WithEvents lblTotalServicios As Label
    Friend WithEvents lblRegistros As Label
    Friend WithEvents lblError As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents QuitarSociosNoEncontradosToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportarNoEncontradosToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents vAsociadoDataGridViewCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DocumentoDataGridViewCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CuotaDataGridViewCol As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DescuentoDataGridViewCol As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
