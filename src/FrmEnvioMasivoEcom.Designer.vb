<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmEnvioMasivoEcom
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
        Me.MenuPrincipal = New System.Windows.Forms.ToolStrip()
        Me.mnuAcciones = New System.Windows.Forms.ToolStripDropDownButton()
        Me.mnuEnviar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSimular = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCupo = New System.Windows.Forms.ToolStripMenuItem()
        Me.sep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSinInformar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRevisarFactura = New System.Windows.Forms.ToolStripMenuItem()
        Me.sep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuExportar = New System.Windows.Forms.ToolStripMenuItem()
        Me.sep3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuMarcarManual = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVolverPendiente = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSeleccion = New System.Windows.Forms.ToolStripDropDownButton()
        Me.mnuMarcarTodas = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDesmarcarTodas = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuConfiguracion = New System.Windows.Forms.ToolStripDropDownButton()
        Me.mnuConfigurar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrueba = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSume = New System.Windows.Forms.ToolStripDropDownButton()
        Me.mnuSumeGenerar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSumeImportar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSumeConfirmar = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnlFiltros = New System.Windows.Forms.Panel()
        Me.lblDesde = New System.Windows.Forms.Label()
        Me.dtpDesde = New System.Windows.Forms.DateTimePicker()
        Me.lblHasta = New System.Windows.Forms.Label()
        Me.dtpHasta = New System.Windows.Forms.DateTimePicker()
        Me.lblJurisdiccion = New System.Windows.Forms.Label()
        Me.txtJurisdiccion = New System.Windows.Forms.TextBox()
        Me.chkSoloErrores = New System.Windows.Forms.CheckBox()
        Me.chkTodas = New System.Windows.Forms.CheckBox()
        Me.btnBuscar = New System.Windows.Forms.Button()
        Me.lblAvisoParametro = New System.Windows.Forms.Label()
        Me.dgvOperaciones = New System.Windows.Forms.DataGridView()
        Me.colSel = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.colDocumento = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colNya = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colJurisdiccion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colComprobante = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colProveedor = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDescripcion = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colImpCuota = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colCuotas = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTotal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colVencimiento = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEstado = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRespuesta = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlPie = New System.Windows.Forms.Panel()
        Me.lblRegistros = New System.Windows.Forms.Label()
        Me.lblTotalCuota = New System.Windows.Forms.Label()
        Me.lblTotalGeneral = New System.Windows.Forms.Label()
        Me.lblEstado = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.LbaDetalle = New System.Windows.Forms.Label()
        Me.btnEnviar = New System.Windows.Forms.Button()
        Me.btnCerrar = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MenuPrincipal.SuspendLayout()
        Me.pnlFiltros.SuspendLayout()
        CType(Me.dgvOperaciones, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPie.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuPrincipal
        '
        Me.MenuPrincipal.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAcciones, Me.mnuSume, Me.mnuSeleccion, Me.mnuConfiguracion})
        Me.MenuPrincipal.AllowMerge = False
        Me.MenuPrincipal.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MenuPrincipal.Location = New System.Drawing.Point(0, 0)
        Me.MenuPrincipal.Name = "MenuPrincipal"
        Me.MenuPrincipal.Size = New System.Drawing.Size(1004, 24)
        Me.MenuPrincipal.TabIndex = 0
        '
        'mnuAcciones
        '
        Me.mnuAcciones.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuEnviar, Me.mnuSimular, Me.mnuCupo, Me.sep1, Me.mnuMarcarManual, Me.mnuVolverPendiente, Me.sep2, Me.mnuSinInformar, Me.mnuRevisarFactura, Me.sep3, Me.mnuExportar})
        Me.mnuAcciones.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.mnuAcciones.Name = "mnuAcciones"
        Me.mnuAcciones.Size = New System.Drawing.Size(70, 20)
        Me.mnuAcciones.Text = "&Acciones"
        '
        'mnuEnviar
        '
        Me.mnuEnviar.Name = "mnuEnviar"
        Me.mnuEnviar.Size = New System.Drawing.Size(280, 22)
        Me.mnuEnviar.Text = "&Enviar a ECOM"
        '
        'mnuSimular
        '
        Me.mnuSimular.Name = "mnuSimular"
        Me.mnuSimular.Size = New System.Drawing.Size(280, 22)
        Me.mnuSimular.Text = "&Simular la seleccionada (no confirma)"
        '
        'mnuCupo
        '
        Me.mnuCupo.Name = "mnuCupo"
        Me.mnuCupo.Size = New System.Drawing.Size(280, 22)
        Me.mnuCupo.Text = "Consultar &cupo del asociado"
        '
        'sep1
        '
        Me.sep1.Name = "sep1"
        Me.sep1.Size = New System.Drawing.Size(277, 6)
        '
        'mnuSinInformar
        '
        Me.mnuSinInformar.Name = "mnuSinInformar"
        Me.mnuSinInformar.Size = New System.Drawing.Size(280, 22)
        Me.mnuSinInformar.Text = "&Recuperar ventas sin informar..."
        '
        'mnuRevisarFactura
        '
        Me.mnuRevisarFactura.Name = "mnuRevisarFactura"
        Me.mnuRevisarFactura.Size = New System.Drawing.Size(280, 22)
        Me.mnuRevisarFactura.Text = "Re&visar factura..."
        '
        'sep2
        '
        Me.sep2.Name = "sep2"
        Me.sep2.Size = New System.Drawing.Size(277, 6)
        '
        'mnuExportar
        '
        Me.mnuExportar.Name = "mnuExportar"
        Me.mnuExportar.Size = New System.Drawing.Size(280, 22)
        Me.mnuExportar.Text = "E&xportar a Excel"
        '
        'sep3
        '
        Me.sep3.Name = "sep3"
        Me.sep3.Size = New System.Drawing.Size(277, 6)
        '
        'mnuMarcarManual
        '
        Me.mnuMarcarManual.Name = "mnuMarcarManual"
        Me.mnuMarcarManual.Size = New System.Drawing.Size(280, 22)
        Me.mnuMarcarManual.Text = "Marcar como cargada a &mano en ECOM"
        '
        'mnuVolverPendiente
        '
        Me.mnuVolverPendiente.Name = "mnuVolverPendiente"
        Me.mnuVolverPendiente.Size = New System.Drawing.Size(280, 22)
        Me.mnuVolverPendiente.Text = "Volver a pe&ndiente"
        '
        'mnuSume
        '
        Me.mnuSume.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSumeGenerar, Me.mnuSumeImportar, Me.mnuSumeConfirmar})
        Me.mnuSume.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.mnuSume.Name = "mnuSume"
        Me.mnuSume.Size = New System.Drawing.Size(107, 20)
        Me.mnuSume.Text = "Archivo &SUME"
        '
        'mnuSumeGenerar
        '
        Me.mnuSumeGenerar.Name = "mnuSumeGenerar"
        Me.mnuSumeGenerar.Size = New System.Drawing.Size(320, 22)
        Me.mnuSumeGenerar.Text = "&Generar archivo con las seleccionadas..."
        '
        'mnuSumeImportar
        '
        Me.mnuSumeImportar.Name = "mnuSumeImportar"
        Me.mnuSumeImportar.Size = New System.Drawing.Size(320, 22)
        Me.mnuSumeImportar.Text = "&Importar respuesta de ECOM..."
        '
        'mnuSumeConfirmar
        '
        Me.mnuSumeConfirmar.Name = "mnuSumeConfirmar"
        Me.mnuSumeConfirmar.Size = New System.Drawing.Size(320, 22)
        Me.mnuSumeConfirmar.Text = "&Dar por aceptado un archivo sin respuesta..."
        '
        'mnuSeleccion
        '
        Me.mnuSeleccion.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuMarcarTodas, Me.mnuDesmarcarTodas})
        Me.mnuSeleccion.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.mnuSeleccion.Name = "mnuSeleccion"
        Me.mnuSeleccion.Size = New System.Drawing.Size(71, 20)
        Me.mnuSeleccion.Text = "Se&lección"
        '
        'mnuMarcarTodas
        '
        Me.mnuMarcarTodas.Name = "mnuMarcarTodas"
        Me.mnuMarcarTodas.Size = New System.Drawing.Size(220, 22)
        Me.mnuMarcarTodas.Text = "&Marcar todas las enviables"
        '
        'mnuDesmarcarTodas
        '
        Me.mnuDesmarcarTodas.Name = "mnuDesmarcarTodas"
        Me.mnuDesmarcarTodas.Size = New System.Drawing.Size(220, 22)
        Me.mnuDesmarcarTodas.Text = "&Desmarcar todas"
        '
        'mnuConfiguracion
        '
        Me.mnuConfiguracion.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuConfigurar, Me.mnuPrueba})
        Me.mnuConfiguracion.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.mnuConfiguracion.Name = "mnuConfiguracion"
        Me.mnuConfiguracion.Size = New System.Drawing.Size(98, 20)
        Me.mnuConfiguracion.Text = "&Configuración"
        '
        'mnuConfigurar
        '
        Me.mnuConfigurar.Name = "mnuConfigurar"
        Me.mnuConfigurar.Size = New System.Drawing.Size(260, 22)
        Me.mnuConfigurar.Text = "Configurar &ECOM..."
        '
        'mnuPrueba
        '
        Me.mnuPrueba.Name = "mnuPrueba"
        Me.mnuPrueba.Size = New System.Drawing.Size(260, 22)
        Me.mnuPrueba.Text = "&Probar conexión (no confirma)..."
        '
        'pnlFiltros
        '
        Me.pnlFiltros.Controls.Add(Me.lblDesde)
        Me.pnlFiltros.Controls.Add(Me.dtpDesde)
        Me.pnlFiltros.Controls.Add(Me.lblHasta)
        Me.pnlFiltros.Controls.Add(Me.dtpHasta)
        Me.pnlFiltros.Controls.Add(Me.lblJurisdiccion)
        Me.pnlFiltros.Controls.Add(Me.txtJurisdiccion)
        Me.pnlFiltros.Controls.Add(Me.chkSoloErrores)
        Me.pnlFiltros.Controls.Add(Me.chkTodas)
        Me.pnlFiltros.Controls.Add(Me.btnBuscar)
        Me.pnlFiltros.Controls.Add(Me.lblAvisoParametro)
        Me.pnlFiltros.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlFiltros.Location = New System.Drawing.Point(0, 24)
        Me.pnlFiltros.Name = "pnlFiltros"
        Me.pnlFiltros.Size = New System.Drawing.Size(1004, 62)
        Me.pnlFiltros.TabIndex = 1
        '
        'lblDesde
        '
        Me.lblDesde.AutoSize = True
        Me.lblDesde.Location = New System.Drawing.Point(12, 14)
        Me.lblDesde.Name = "lblDesde"
        Me.lblDesde.Size = New System.Drawing.Size(87, 13)
        Me.lblDesde.TabIndex = 0
        Me.lblDesde.Text = "Vencimiento del:"
        '
        'dtpDesde
        '
        Me.dtpDesde.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpDesde.Location = New System.Drawing.Point(105, 10)
        Me.dtpDesde.Name = "dtpDesde"
        Me.dtpDesde.Size = New System.Drawing.Size(95, 20)
        Me.dtpDesde.TabIndex = 1
        '
        'lblHasta
        '
        Me.lblHasta.AutoSize = True
        Me.lblHasta.Location = New System.Drawing.Point(208, 14)
        Me.lblHasta.Name = "lblHasta"
        Me.lblHasta.Size = New System.Drawing.Size(17, 13)
        Me.lblHasta.TabIndex = 2
        Me.lblHasta.Text = "al:"
        '
        'dtpHasta
        '
        Me.dtpHasta.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpHasta.Location = New System.Drawing.Point(230, 10)
        Me.dtpHasta.Name = "dtpHasta"
        Me.dtpHasta.Size = New System.Drawing.Size(95, 20)
        Me.dtpHasta.TabIndex = 3
        '
        'lblJurisdiccion
        '
        Me.lblJurisdiccion.AutoSize = True
        Me.lblJurisdiccion.Location = New System.Drawing.Point(345, 14)
        Me.lblJurisdiccion.Name = "lblJurisdiccion"
        Me.lblJurisdiccion.Size = New System.Drawing.Size(66, 13)
        Me.lblJurisdiccion.TabIndex = 4
        Me.lblJurisdiccion.Text = "Jurisdicción:"
        '
        'txtJurisdiccion
        '
        Me.txtJurisdiccion.Location = New System.Drawing.Point(415, 10)
        Me.txtJurisdiccion.MaxLength = 10
        Me.txtJurisdiccion.Name = "txtJurisdiccion"
        Me.txtJurisdiccion.Size = New System.Drawing.Size(55, 20)
        Me.txtJurisdiccion.TabIndex = 5
        '
        'chkSoloErrores
        '
        Me.chkSoloErrores.AutoSize = True
        Me.chkSoloErrores.Location = New System.Drawing.Point(495, 12)
        Me.chkSoloErrores.Name = "chkSoloErrores"
        Me.chkSoloErrores.Size = New System.Drawing.Size(126, 17)
        Me.chkSoloErrores.TabIndex = 6
        Me.chkSoloErrores.Text = "Sólo las que fallaron"
        Me.chkSoloErrores.UseVisualStyleBackColor = True
        '
        'chkTodas
        '
        Me.chkTodas.AutoSize = True
        Me.chkTodas.Location = New System.Drawing.Point(635, 12)
        Me.chkTodas.Name = "chkTodas"
        Me.chkTodas.Size = New System.Drawing.Size(150, 17)
        Me.chkTodas.TabIndex = 7
        Me.chkTodas.Text = "Ver todas (incl. enviadas)"
        Me.chkTodas.UseVisualStyleBackColor = True
        '
        'btnBuscar
        '
        Me.btnBuscar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBuscar.Location = New System.Drawing.Point(900, 8)
        Me.btnBuscar.Name = "btnBuscar"
        Me.btnBuscar.Size = New System.Drawing.Size(92, 25)
        Me.btnBuscar.TabIndex = 8
        Me.btnBuscar.Text = "Buscar"
        Me.btnBuscar.UseVisualStyleBackColor = True
        '
        'lblAvisoParametro
        '
        Me.lblAvisoParametro.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAvisoParametro.AutoEllipsis = True
        Me.lblAvisoParametro.Location = New System.Drawing.Point(12, 40)
        Me.lblAvisoParametro.Name = "lblAvisoParametro"
        Me.lblAvisoParametro.Size = New System.Drawing.Size(980, 15)
        Me.lblAvisoParametro.TabIndex = 9
        Me.lblAvisoParametro.Visible = False
        '
        'dgvOperaciones
        '
        Me.dgvOperaciones.AllowUserToAddRows = False
        Me.dgvOperaciones.AllowUserToDeleteRows = False
        Me.dgvOperaciones.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvOperaciones.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colSel, Me.colDocumento, Me.colNya, Me.colJurisdiccion, Me.colComprobante, Me.colProveedor, Me.colDescripcion, Me.colImpCuota, Me.colCuotas, Me.colTotal, Me.colVencimiento, Me.colEstado, Me.colRespuesta})
        Me.dgvOperaciones.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvOperaciones.Location = New System.Drawing.Point(0, 86)
        Me.dgvOperaciones.Name = "dgvOperaciones"
        Me.dgvOperaciones.RowHeadersVisible = False
        Me.dgvOperaciones.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvOperaciones.Size = New System.Drawing.Size(1004, 393)
        Me.dgvOperaciones.TabIndex = 2
        '
        'colSel
        '
        Me.colSel.HeaderText = ""
        Me.colSel.Name = "colSel"
        Me.colSel.Width = 30
        '
        'colDocumento
        '
        Me.colDocumento.DataPropertyName = "v_Documento"
        Me.colDocumento.HeaderText = "Documento"
        Me.colDocumento.Name = "colDocumento"
        Me.colDocumento.ReadOnly = True
        Me.colDocumento.Width = 90
        '
        'colNya
        '
        Me.colNya.DataPropertyName = "nya"
        Me.colNya.HeaderText = "Nombre y Apellido"
        Me.colNya.Name = "colNya"
        Me.colNya.ReadOnly = True
        Me.colNya.Width = 175
        '
        'colJurisdiccion
        '
        Me.colJurisdiccion.DataPropertyName = "jurisdiccion"
        Me.colJurisdiccion.HeaderText = "Juris."
        Me.colJurisdiccion.Name = "colJurisdiccion"
        Me.colJurisdiccion.ReadOnly = True
        Me.colJurisdiccion.Width = 45
        '
        'colComprobante
        '
        Me.colComprobante.DataPropertyName = "comprobante"
        Me.colComprobante.HeaderText = "Comprobante"
        Me.colComprobante.Name = "colComprobante"
        Me.colComprobante.ReadOnly = True
        Me.colComprobante.Width = 85
        '
        'colProveedor
        '
        Me.colProveedor.DataPropertyName = "proveedor"
        Me.colProveedor.HeaderText = "Prov."
        Me.colProveedor.Name = "colProveedor"
        Me.colProveedor.ReadOnly = True
        Me.colProveedor.Width = 50
        '
        'colDescripcion
        '
        Me.colDescripcion.DataPropertyName = "descripcion"
        Me.colDescripcion.HeaderText = "Descripción"
        Me.colDescripcion.Name = "colDescripcion"
        Me.colDescripcion.ReadOnly = True
        Me.colDescripcion.Width = 155
        '
        'colImpCuota
        '
        Me.colImpCuota.DataPropertyName = "v_ImporteCuota"
        Me.colImpCuota.DefaultCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.colImpCuota.DefaultCellStyle.Format = "c"
        Me.colImpCuota.HeaderText = "Imp. Cuota"
        Me.colImpCuota.Name = "colImpCuota"
        Me.colImpCuota.ReadOnly = True
        Me.colImpCuota.Width = 85
        '
        'colCuotas
        '
        Me.colCuotas.DataPropertyName = "nro_cuotas"
        Me.colCuotas.DefaultCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.colCuotas.HeaderText = "Cuotas"
        Me.colCuotas.Name = "colCuotas"
        Me.colCuotas.ReadOnly = True
        Me.colCuotas.Width = 55
        '
        'colTotal
        '
        Me.colTotal.DataPropertyName = "v_ImporteTotal"
        Me.colTotal.DefaultCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.colTotal.DefaultCellStyle.Format = "c"
        Me.colTotal.HeaderText = "Total"
        Me.colTotal.Name = "colTotal"
        Me.colTotal.ReadOnly = True
        Me.colTotal.Width = 90
        '
        'colVencimiento
        '
        Me.colVencimiento.DataPropertyName = "vencimiento"
        Me.colVencimiento.DefaultCellStyle.Format = "d"
        Me.colVencimiento.HeaderText = "1er Venc."
        Me.colVencimiento.Name = "colVencimiento"
        Me.colVencimiento.ReadOnly = True
        Me.colVencimiento.Width = 75
        '
        'colEstado
        '
        Me.colEstado.DataPropertyName = "estado"
        Me.colEstado.HeaderText = "Estado"
        Me.colEstado.Name = "colEstado"
        Me.colEstado.ReadOnly = True
        Me.colEstado.Width = 75
        '
        'colRespuesta
        '
        Me.colRespuesta.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colRespuesta.DataPropertyName = "respuesta"
        Me.colRespuesta.HeaderText = "Respuesta de ECOM"
        Me.colRespuesta.MinimumWidth = 150
        Me.colRespuesta.Name = "colRespuesta"
        Me.colRespuesta.ReadOnly = True
        '
        'pnlPie
        '
        Me.pnlPie.Controls.Add(Me.lblRegistros)
        Me.pnlPie.Controls.Add(Me.lblTotalCuota)
        Me.pnlPie.Controls.Add(Me.lblTotalGeneral)
        Me.pnlPie.Controls.Add(Me.lblEstado)
        Me.pnlPie.Controls.Add(Me.ProgressBar1)
        Me.pnlPie.Controls.Add(Me.LbaDetalle)
        Me.pnlPie.Controls.Add(Me.btnEnviar)
        Me.pnlPie.Controls.Add(Me.btnCerrar)
        Me.pnlPie.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlPie.Location = New System.Drawing.Point(0, 479)
        Me.pnlPie.Name = "pnlPie"
        Me.pnlPie.Size = New System.Drawing.Size(1004, 82)
        Me.pnlPie.TabIndex = 3
        '
        'lblRegistros
        '
        Me.lblRegistros.AutoSize = True
        Me.lblRegistros.Location = New System.Drawing.Point(12, 10)
        Me.lblRegistros.Name = "lblRegistros"
        Me.lblRegistros.Size = New System.Drawing.Size(0, 13)
        Me.lblRegistros.TabIndex = 0
        '
        'lblTotalCuota
        '
        Me.lblTotalCuota.AutoSize = True
        Me.lblTotalCuota.Location = New System.Drawing.Point(200, 10)
        Me.lblTotalCuota.Name = "lblTotalCuota"
        Me.lblTotalCuota.Size = New System.Drawing.Size(0, 13)
        Me.lblTotalCuota.TabIndex = 1
        '
        'lblTotalGeneral
        '
        Me.lblTotalGeneral.AutoSize = True
        Me.lblTotalGeneral.Location = New System.Drawing.Point(400, 10)
        Me.lblTotalGeneral.Name = "lblTotalGeneral"
        Me.lblTotalGeneral.Size = New System.Drawing.Size(0, 13)
        Me.lblTotalGeneral.TabIndex = 2
        '
        'lblEstado
        '
        Me.lblEstado.AutoEllipsis = True
        Me.lblEstado.Location = New System.Drawing.Point(12, 31)
        Me.lblEstado.Name = "lblEstado"
        Me.lblEstado.Size = New System.Drawing.Size(720, 15)
        Me.lblEstado.TabIndex = 3
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(15, 53)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(600, 16)
        Me.ProgressBar1.TabIndex = 4
        '
        'LbaDetalle
        '
        Me.LbaDetalle.AutoSize = True
        Me.LbaDetalle.Location = New System.Drawing.Point(625, 55)
        Me.LbaDetalle.Name = "LbaDetalle"
        Me.LbaDetalle.Size = New System.Drawing.Size(0, 13)
        Me.LbaDetalle.TabIndex = 5
        '
        'btnEnviar
        '
        Me.btnEnviar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEnviar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEnviar.Location = New System.Drawing.Point(750, 22)
        Me.btnEnviar.Name = "btnEnviar"
        Me.btnEnviar.Size = New System.Drawing.Size(150, 34)
        Me.btnEnviar.TabIndex = 6
        Me.btnEnviar.Text = "Enviar a ECOM"
        Me.btnEnviar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnEnviar.UseVisualStyleBackColor = True
        '
        'btnCerrar
        '
        Me.btnCerrar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCerrar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCerrar.Location = New System.Drawing.Point(910, 22)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(82, 34)
        Me.btnCerrar.TabIndex = 7
        Me.btnCerrar.Text = "Cerrar"
        Me.btnCerrar.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCerrar.UseVisualStyleBackColor = True
        '
        'FrmEnvioMasivoEcom
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1004, 561)
        Me.Controls.Add(Me.dgvOperaciones)
        Me.Controls.Add(Me.pnlPie)
        Me.Controls.Add(Me.pnlFiltros)
        Me.Controls.Add(Me.MenuPrincipal)
        Me.MinimumSize = New System.Drawing.Size(950, 520)
        Me.Name = "FrmEnvioMasivoEcom"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Envío de operaciones a ECOM"
        Me.MenuPrincipal.ResumeLayout(False)
        Me.MenuPrincipal.PerformLayout()
        Me.pnlFiltros.ResumeLayout(False)
        Me.pnlFiltros.PerformLayout()
        CType(Me.dgvOperaciones, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPie.ResumeLayout(False)
        Me.pnlPie.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuPrincipal As System.Windows.Forms.ToolStrip
    Friend WithEvents mnuAcciones As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents mnuEnviar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSimular As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCupo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSinInformar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRevisarFactura As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuExportar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sep3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuMarcarManual As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVolverPendiente As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSeleccion As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents mnuMarcarTodas As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDesmarcarTodas As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuConfiguracion As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents mnuConfigurar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPrueba As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSume As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents mnuSumeGenerar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSumeImportar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSumeConfirmar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlFiltros As System.Windows.Forms.Panel
    Friend WithEvents lblDesde As System.Windows.Forms.Label
    Friend WithEvents dtpDesde As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblHasta As System.Windows.Forms.Label
    Friend WithEvents dtpHasta As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblJurisdiccion As System.Windows.Forms.Label
    Friend WithEvents txtJurisdiccion As System.Windows.Forms.TextBox
    Friend WithEvents chkSoloErrores As System.Windows.Forms.CheckBox
    Friend WithEvents chkTodas As System.Windows.Forms.CheckBox
    Friend WithEvents btnBuscar As System.Windows.Forms.Button
    Friend WithEvents lblAvisoParametro As System.Windows.Forms.Label
    Friend WithEvents dgvOperaciones As System.Windows.Forms.DataGridView
    Friend WithEvents colSel As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colDocumento As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colNya As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colJurisdiccion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colComprobante As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colProveedor As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDescripcion As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colImpCuota As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colCuotas As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTotal As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colVencimiento As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colEstado As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRespuesta As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pnlPie As System.Windows.Forms.Panel
    Friend WithEvents lblRegistros As System.Windows.Forms.Label
    Friend WithEvents lblTotalCuota As System.Windows.Forms.Label
    Friend WithEvents lblTotalGeneral As System.Windows.Forms.Label
    Friend WithEvents lblEstado As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents LbaDetalle As System.Windows.Forms.Label
    Friend WithEvents btnEnviar As System.Windows.Forms.Button
    Friend WithEvents btnCerrar As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
