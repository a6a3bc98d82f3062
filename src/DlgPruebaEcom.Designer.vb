<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DlgPruebaEcom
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
        Me.grpDatos = New System.Windows.Forms.GroupBox()
        Me.lblDni = New System.Windows.Forms.Label()
        Me.txtDni = New System.Windows.Forms.TextBox()
        Me.lblTipoDoc = New System.Windows.Forms.Label()
        Me.cboTipoDoc = New System.Windows.Forms.ComboBox()
        Me.lblJurisdiccion = New System.Windows.Forms.Label()
        Me.txtJurisdiccion = New System.Windows.Forms.TextBox()
        Me.lblSucursal = New System.Windows.Forms.Label()
        Me.txtSucursal = New System.Windows.Forms.TextBox()
        Me.lblProveedor = New System.Windows.Forms.Label()
        Me.txtProveedor = New System.Windows.Forms.TextBox()
        Me.lblComprobante = New System.Windows.Forms.Label()
        Me.txtComprobante = New System.Windows.Forms.TextBox()
        Me.lblDescripcion = New System.Windows.Forms.Label()
        Me.txtDescripcion = New System.Windows.Forms.TextBox()
        Me.lblImporte = New System.Windows.Forms.Label()
        Me.txtImporte = New System.Windows.Forms.TextBox()
        Me.lblCuotas = New System.Windows.Forms.Label()
        Me.txtCuotas = New System.Windows.Forms.TextBox()
        Me.lblVencimiento = New System.Windows.Forms.Label()
        Me.dtpVencimiento = New System.Windows.Forms.DateTimePicker()
        Me.lblLeyenda = New System.Windows.Forms.Label()
        Me.txtResultado = New System.Windows.Forms.TextBox()
        Me.lblAviso = New System.Windows.Forms.Label()
        Me.btnSimular = New System.Windows.Forms.Button()
        Me.btnCupo = New System.Windows.Forms.Button()
        Me.btnOperaciones = New System.Windows.Forms.Button()
        Me.btnConfigurar = New System.Windows.Forms.Button()
        Me.btnCerrar = New System.Windows.Forms.Button()
        Me.grpDatos.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpDatos
        '
        Me.grpDatos.Controls.Add(Me.dtpVencimiento)
        Me.grpDatos.Controls.Add(Me.lblVencimiento)
        Me.grpDatos.Controls.Add(Me.txtCuotas)
        Me.grpDatos.Controls.Add(Me.lblCuotas)
        Me.grpDatos.Controls.Add(Me.txtImporte)
        Me.grpDatos.Controls.Add(Me.lblImporte)
        Me.grpDatos.Controls.Add(Me.txtDescripcion)
        Me.grpDatos.Controls.Add(Me.lblDescripcion)
        Me.grpDatos.Controls.Add(Me.txtComprobante)
        Me.grpDatos.Controls.Add(Me.lblComprobante)
        Me.grpDatos.Controls.Add(Me.txtProveedor)
        Me.grpDatos.Controls.Add(Me.lblProveedor)
        Me.grpDatos.Controls.Add(Me.txtSucursal)
        Me.grpDatos.Controls.Add(Me.lblSucursal)
        Me.grpDatos.Controls.Add(Me.txtJurisdiccion)
        Me.grpDatos.Controls.Add(Me.lblJurisdiccion)
        Me.grpDatos.Controls.Add(Me.cboTipoDoc)
        Me.grpDatos.Controls.Add(Me.lblTipoDoc)
        Me.grpDatos.Controls.Add(Me.txtDni)
        Me.grpDatos.Controls.Add(Me.lblDni)
        Me.grpDatos.Location = New System.Drawing.Point(12, 12)
        Me.grpDatos.Name = "grpDatos"
        Me.grpDatos.Size = New System.Drawing.Size(700, 130)
        Me.grpDatos.TabIndex = 0
        Me.grpDatos.TabStop = False
        Me.grpDatos.Text = "Operación de prueba"
        '
        'lblDni
        '
        Me.lblDni.AutoSize = True
        Me.lblDni.Location = New System.Drawing.Point(15, 28)
        Me.lblDni.Name = "lblDni"
        Me.lblDni.Size = New System.Drawing.Size(65, 13)
        Me.lblDni.TabIndex = 0
        Me.lblDni.Text = "Documento:"
        '
        'txtDni
        '
        Me.txtDni.Location = New System.Drawing.Point(95, 25)
        Me.txtDni.MaxLength = 8
        Me.txtDni.Name = "txtDni"
        Me.txtDni.Size = New System.Drawing.Size(90, 20)
        Me.txtDni.TabIndex = 1
        '
        'lblTipoDoc
        '
        Me.lblTipoDoc.AutoSize = True
        Me.lblTipoDoc.Location = New System.Drawing.Point(200, 28)
        Me.lblTipoDoc.Name = "lblTipoDoc"
        Me.lblTipoDoc.Size = New System.Drawing.Size(31, 13)
        Me.lblTipoDoc.TabIndex = 2
        Me.lblTipoDoc.Text = "Tipo:"
        '
        'cboTipoDoc
        '
        Me.cboTipoDoc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTipoDoc.Location = New System.Drawing.Point(240, 25)
        Me.cboTipoDoc.Name = "cboTipoDoc"
        Me.cboTipoDoc.Size = New System.Drawing.Size(70, 21)
        Me.cboTipoDoc.TabIndex = 3
        '
        'lblJurisdiccion
        '
        Me.lblJurisdiccion.AutoSize = True
        Me.lblJurisdiccion.Location = New System.Drawing.Point(330, 28)
        Me.lblJurisdiccion.Name = "lblJurisdiccion"
        Me.lblJurisdiccion.Size = New System.Drawing.Size(70, 13)
        Me.lblJurisdiccion.TabIndex = 4
        Me.lblJurisdiccion.Text = "Jurisdicción:"
        '
        'txtJurisdiccion
        '
        Me.txtJurisdiccion.Location = New System.Drawing.Point(410, 25)
        Me.txtJurisdiccion.MaxLength = 10
        Me.txtJurisdiccion.Name = "txtJurisdiccion"
        Me.txtJurisdiccion.Size = New System.Drawing.Size(60, 20)
        Me.txtJurisdiccion.TabIndex = 5
        '
        'lblSucursal
        '
        Me.lblSucursal.AutoSize = True
        Me.lblSucursal.Location = New System.Drawing.Point(490, 28)
        Me.lblSucursal.Name = "lblSucursal"
        Me.lblSucursal.Size = New System.Drawing.Size(83, 13)
        Me.lblSucursal.TabIndex = 6
        Me.lblSucursal.Text = "Sucursal (3 díg.):"
        '
        'txtSucursal
        '
        Me.txtSucursal.Location = New System.Drawing.Point(590, 25)
        Me.txtSucursal.MaxLength = 3
        Me.txtSucursal.Name = "txtSucursal"
        Me.txtSucursal.Size = New System.Drawing.Size(50, 20)
        Me.txtSucursal.TabIndex = 7
        '
        'lblProveedor
        '
        Me.lblProveedor.AutoSize = True
        Me.lblProveedor.Location = New System.Drawing.Point(15, 62)
        Me.lblProveedor.Name = "lblProveedor"
        Me.lblProveedor.Size = New System.Drawing.Size(60, 13)
        Me.lblProveedor.TabIndex = 8
        Me.lblProveedor.Text = "Proveedor:"
        '
        'txtProveedor
        '
        Me.txtProveedor.Location = New System.Drawing.Point(95, 59)
        Me.txtProveedor.MaxLength = 5
        Me.txtProveedor.Name = "txtProveedor"
        Me.txtProveedor.Size = New System.Drawing.Size(90, 20)
        Me.txtProveedor.TabIndex = 9
        '
        'lblComprobante
        '
        Me.lblComprobante.AutoSize = True
        Me.lblComprobante.Location = New System.Drawing.Point(200, 62)
        Me.lblComprobante.Name = "lblComprobante"
        Me.lblComprobante.Size = New System.Drawing.Size(74, 13)
        Me.lblComprobante.TabIndex = 10
        Me.lblComprobante.Text = "Comprobante:"
        '
        'txtComprobante
        '
        Me.txtComprobante.Location = New System.Drawing.Point(285, 59)
        Me.txtComprobante.MaxLength = 8
        Me.txtComprobante.Name = "txtComprobante"
        Me.txtComprobante.Size = New System.Drawing.Size(90, 20)
        Me.txtComprobante.TabIndex = 11
        '
        'lblDescripcion
        '
        Me.lblDescripcion.AutoSize = True
        Me.lblDescripcion.Location = New System.Drawing.Point(390, 62)
        Me.lblDescripcion.Name = "lblDescripcion"
        Me.lblDescripcion.Size = New System.Drawing.Size(66, 13)
        Me.lblDescripcion.TabIndex = 12
        Me.lblDescripcion.Text = "Descripción:"
        '
        'txtDescripcion
        '
        Me.txtDescripcion.Location = New System.Drawing.Point(465, 59)
        Me.txtDescripcion.MaxLength = 100
        Me.txtDescripcion.Name = "txtDescripcion"
        Me.txtDescripcion.Size = New System.Drawing.Size(175, 20)
        Me.txtDescripcion.TabIndex = 13
        '
        'lblImporte
        '
        Me.lblImporte.AutoSize = True
        Me.lblImporte.Location = New System.Drawing.Point(15, 96)
        Me.lblImporte.Name = "lblImporte"
        Me.lblImporte.Size = New System.Drawing.Size(69, 13)
        Me.lblImporte.TabIndex = 14
        Me.lblImporte.Text = "Imp. cuota:"
        '
        'txtImporte
        '
        Me.txtImporte.Location = New System.Drawing.Point(95, 93)
        Me.txtImporte.MaxLength = 12
        Me.txtImporte.Name = "txtImporte"
        Me.txtImporte.Size = New System.Drawing.Size(90, 20)
        Me.txtImporte.TabIndex = 15
        '
        'lblCuotas
        '
        Me.lblCuotas.AutoSize = True
        Me.lblCuotas.Location = New System.Drawing.Point(200, 96)
        Me.lblCuotas.Name = "lblCuotas"
        Me.lblCuotas.Size = New System.Drawing.Size(44, 13)
        Me.lblCuotas.TabIndex = 16
        Me.lblCuotas.Text = "Cuotas:"
        '
        'txtCuotas
        '
        Me.txtCuotas.Location = New System.Drawing.Point(285, 93)
        Me.txtCuotas.MaxLength = 3
        Me.txtCuotas.Name = "txtCuotas"
        Me.txtCuotas.Size = New System.Drawing.Size(50, 20)
        Me.txtCuotas.TabIndex = 17
        '
        'lblVencimiento
        '
        Me.lblVencimiento.AutoSize = True
        Me.lblVencimiento.Location = New System.Drawing.Point(390, 96)
        Me.lblVencimiento.Name = "lblVencimiento"
        Me.lblVencimiento.Size = New System.Drawing.Size(60, 13)
        Me.lblVencimiento.TabIndex = 18
        Me.lblVencimiento.Text = "1er venc.:"
        '
        'dtpVencimiento
        '
        Me.dtpVencimiento.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpVencimiento.Location = New System.Drawing.Point(465, 92)
        Me.dtpVencimiento.Name = "dtpVencimiento"
        Me.dtpVencimiento.Size = New System.Drawing.Size(110, 20)
        Me.dtpVencimiento.TabIndex = 19
        '
        'lblLeyenda
        '
        Me.lblLeyenda.AutoSize = True
        Me.lblLeyenda.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblLeyenda.Location = New System.Drawing.Point(12, 150)
        Me.lblLeyenda.Name = "lblLeyenda"
        Me.lblLeyenda.Size = New System.Drawing.Size(500, 13)
        Me.lblLeyenda.TabIndex = 1
        Me.lblLeyenda.Text = "Estas acciones NO cargan, modifican ni dan de baja nada en ECOM. La simulación se " & _
    "detiene antes de grabar."
        '
        'txtResultado
        '
        Me.txtResultado.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txtResultado.Font = New System.Drawing.Font("Consolas", 8.25!)
        Me.txtResultado.Location = New System.Drawing.Point(15, 232)
        Me.txtResultado.Multiline = True
        Me.txtResultado.Name = "txtResultado"
        Me.txtResultado.ReadOnly = True
        Me.txtResultado.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtResultado.Size = New System.Drawing.Size(697, 260)
        Me.txtResultado.TabIndex = 7
        Me.txtResultado.WordWrap = False
        '
        'lblAviso
        '
        Me.lblAviso.AutoSize = True
        Me.lblAviso.Location = New System.Drawing.Point(12, 212)
        Me.lblAviso.Name = "lblAviso"
        Me.lblAviso.Size = New System.Drawing.Size(0, 13)
        Me.lblAviso.TabIndex = 6
        '
        'btnSimular
        '
        Me.btnSimular.Location = New System.Drawing.Point(15, 172)
        Me.btnSimular.Name = "btnSimular"
        Me.btnSimular.Size = New System.Drawing.Size(175, 30)
        Me.btnSimular.TabIndex = 2
        Me.btnSimular.Text = "Simular alta (sin confirmar)"
        Me.btnSimular.UseVisualStyleBackColor = True
        '
        'btnCupo
        '
        Me.btnCupo.Location = New System.Drawing.Point(200, 172)
        Me.btnCupo.Name = "btnCupo"
        Me.btnCupo.Size = New System.Drawing.Size(130, 30)
        Me.btnCupo.TabIndex = 3
        Me.btnCupo.Text = "Consultar cupo"
        Me.btnCupo.UseVisualStyleBackColor = True
        '
        'btnOperaciones
        '
        Me.btnOperaciones.Location = New System.Drawing.Point(340, 172)
        Me.btnOperaciones.Name = "btnOperaciones"
        Me.btnOperaciones.Size = New System.Drawing.Size(150, 30)
        Me.btnOperaciones.TabIndex = 4
        Me.btnOperaciones.Text = "Ver operaciones del agente"
        Me.btnOperaciones.UseVisualStyleBackColor = True
        '
        'btnConfigurar
        '
        Me.btnConfigurar.Location = New System.Drawing.Point(500, 172)
        Me.btnConfigurar.Name = "btnConfigurar"
        Me.btnConfigurar.Size = New System.Drawing.Size(120, 30)
        Me.btnConfigurar.TabIndex = 5
        Me.btnConfigurar.Text = "Configurar ECOM"
        Me.btnConfigurar.UseVisualStyleBackColor = True
        '
        'btnCerrar
        '
        Me.btnCerrar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCerrar.Location = New System.Drawing.Point(627, 500)
        Me.btnCerrar.Name = "btnCerrar"
        Me.btnCerrar.Size = New System.Drawing.Size(85, 28)
        Me.btnCerrar.TabIndex = 8
        Me.btnCerrar.Text = "Cerrar"
        Me.btnCerrar.UseVisualStyleBackColor = True
        '
        'DlgPruebaEcom
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCerrar
        Me.ClientSize = New System.Drawing.Size(724, 540)
        Me.Controls.Add(Me.btnCerrar)
        Me.Controls.Add(Me.txtResultado)
        Me.Controls.Add(Me.lblAviso)
        Me.Controls.Add(Me.btnConfigurar)
        Me.Controls.Add(Me.btnOperaciones)
        Me.Controls.Add(Me.btnCupo)
        Me.Controls.Add(Me.btnSimular)
        Me.Controls.Add(Me.lblLeyenda)
        Me.Controls.Add(Me.grpDatos)
        Me.MinimumSize = New System.Drawing.Size(740, 480)
        Me.Name = "DlgPruebaEcom"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Prueba de conexión con ECOM (no confirma operaciones)"
        Me.grpDatos.ResumeLayout(False)
        Me.grpDatos.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents grpDatos As System.Windows.Forms.GroupBox
    Friend WithEvents lblDni As System.Windows.Forms.Label
    Friend WithEvents txtDni As System.Windows.Forms.TextBox
    Friend WithEvents lblTipoDoc As System.Windows.Forms.Label
    Friend WithEvents cboTipoDoc As System.Windows.Forms.ComboBox
    Friend WithEvents lblJurisdiccion As System.Windows.Forms.Label
    Friend WithEvents txtJurisdiccion As System.Windows.Forms.TextBox
    Friend WithEvents lblSucursal As System.Windows.Forms.Label
    Friend WithEvents txtSucursal As System.Windows.Forms.TextBox
    Friend WithEvents lblProveedor As System.Windows.Forms.Label
    Friend WithEvents txtProveedor As System.Windows.Forms.TextBox
    Friend WithEvents lblComprobante As System.Windows.Forms.Label
    Friend WithEvents txtComprobante As System.Windows.Forms.TextBox
    Friend WithEvents lblDescripcion As System.Windows.Forms.Label
    Friend WithEvents txtDescripcion As System.Windows.Forms.TextBox
    Friend WithEvents lblImporte As System.Windows.Forms.Label
    Friend WithEvents txtImporte As System.Windows.Forms.TextBox
    Friend WithEvents lblCuotas As System.Windows.Forms.Label
    Friend WithEvents txtCuotas As System.Windows.Forms.TextBox
    Friend WithEvents lblVencimiento As System.Windows.Forms.Label
    Friend WithEvents dtpVencimiento As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblLeyenda As System.Windows.Forms.Label
    Friend WithEvents btnSimular As System.Windows.Forms.Button
    Friend WithEvents btnCupo As System.Windows.Forms.Button
    Friend WithEvents btnOperaciones As System.Windows.Forms.Button
    Friend WithEvents btnConfigurar As System.Windows.Forms.Button
    Friend WithEvents lblAviso As System.Windows.Forms.Label
    Friend WithEvents txtResultado As System.Windows.Forms.TextBox
    Friend WithEvents btnCerrar As System.Windows.Forms.Button
End Class
