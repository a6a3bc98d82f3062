<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DlgCredencialesEcom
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
        Me.lblUrl = New System.Windows.Forms.Label()
        Me.txtUrl = New System.Windows.Forms.TextBox()
        Me.lblAsociacion = New System.Windows.Forms.Label()
        Me.txtAsociacion = New System.Windows.Forms.TextBox()
        Me.lblJurisdiccion = New System.Windows.Forms.Label()
        Me.txtJurisdiccion = New System.Windows.Forms.TextBox()
        Me.lblProveedorServicios = New System.Windows.Forms.Label()
        Me.txtProveedorServicios = New System.Windows.Forms.TextBox()
        Me.lblUsuario = New System.Windows.Forms.Label()
        Me.txtUsuario = New System.Windows.Forms.TextBox()
        Me.lblClave = New System.Windows.Forms.Label()
        Me.txtClave = New System.Windows.Forms.TextBox()
        Me.chkUsaEcom = New System.Windows.Forms.CheckBox()
        Me.chkAutomatica = New System.Windows.Forms.CheckBox()
        Me.lblEstado = New System.Windows.Forms.Label()
        Me.btnProbar = New System.Windows.Forms.Button()
        Me.btnAceptar = New System.Windows.Forms.Button()
        Me.btnCancelar = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblUrl
        '
        Me.lblUrl.AutoSize = True
        Me.lblUrl.Location = New System.Drawing.Point(12, 18)
        Me.lblUrl.Name = "lblUrl"
        Me.lblUrl.Size = New System.Drawing.Size(29, 13)
        Me.lblUrl.TabIndex = 0
        Me.lblUrl.Text = "URL:"
        '
        'txtUrl
        '
        Me.txtUrl.Location = New System.Drawing.Point(160, 15)
        Me.txtUrl.Name = "txtUrl"
        Me.txtUrl.Size = New System.Drawing.Size(280, 20)
        Me.txtUrl.TabIndex = 1
        '
        'lblAsociacion
        '
        Me.lblAsociacion.AutoSize = True
        Me.lblAsociacion.Location = New System.Drawing.Point(12, 44)
        Me.lblAsociacion.Name = "lblAsociacion"
        Me.lblAsociacion.Size = New System.Drawing.Size(114, 13)
        Me.lblAsociacion.TabIndex = 2
        Me.lblAsociacion.Text = "Nro de asociación:"
        '
        'txtAsociacion
        '
        Me.txtAsociacion.Location = New System.Drawing.Point(160, 41)
        Me.txtAsociacion.MaxLength = 10
        Me.txtAsociacion.Name = "txtAsociacion"
        Me.txtAsociacion.Size = New System.Drawing.Size(100, 20)
        Me.txtAsociacion.TabIndex = 3
        '
        'lblJurisdiccion
        '
        Me.lblJurisdiccion.AutoSize = True
        Me.lblJurisdiccion.Location = New System.Drawing.Point(12, 70)
        Me.lblJurisdiccion.Name = "lblJurisdiccion"
        Me.lblJurisdiccion.Size = New System.Drawing.Size(134, 13)
        Me.lblJurisdiccion.TabIndex = 4
        Me.lblJurisdiccion.Text = "Jurisdicción por defecto:"
        '
        'txtJurisdiccion
        '
        Me.txtJurisdiccion.Location = New System.Drawing.Point(160, 67)
        Me.txtJurisdiccion.MaxLength = 10
        Me.txtJurisdiccion.Name = "txtJurisdiccion"
        Me.txtJurisdiccion.Size = New System.Drawing.Size(100, 20)
        Me.txtJurisdiccion.TabIndex = 5
        '
        'lblProveedorServicios
        '
        Me.lblProveedorServicios.AutoSize = True
        Me.lblProveedorServicios.Location = New System.Drawing.Point(12, 96)
        Me.lblProveedorServicios.Name = "lblProveedorServicios"
        Me.lblProveedorServicios.Size = New System.Drawing.Size(140, 13)
        Me.lblProveedorServicios.TabIndex = 6
        Me.lblProveedorServicios.Text = "Legajo prov. servicios:"
        '
        'txtProveedorServicios
        '
        Me.txtProveedorServicios.Location = New System.Drawing.Point(160, 93)
        Me.txtProveedorServicios.MaxLength = 10
        Me.txtProveedorServicios.Name = "txtProveedorServicios"
        Me.txtProveedorServicios.Size = New System.Drawing.Size(100, 20)
        Me.txtProveedorServicios.TabIndex = 7
        '
        'lblUsuario
        '
        Me.lblUsuario.AutoSize = True
        Me.lblUsuario.Location = New System.Drawing.Point(12, 130)
        Me.lblUsuario.Name = "lblUsuario"
        Me.lblUsuario.Size = New System.Drawing.Size(46, 13)
        Me.lblUsuario.TabIndex = 8
        Me.lblUsuario.Text = "Usuario:"
        '
        'txtUsuario
        '
        Me.txtUsuario.Location = New System.Drawing.Point(160, 127)
        Me.txtUsuario.MaxLength = 50
        Me.txtUsuario.Name = "txtUsuario"
        Me.txtUsuario.Size = New System.Drawing.Size(180, 20)
        Me.txtUsuario.TabIndex = 9
        '
        'lblClave
        '
        Me.lblClave.AutoSize = True
        Me.lblClave.Location = New System.Drawing.Point(12, 156)
        Me.lblClave.Name = "lblClave"
        Me.lblClave.Size = New System.Drawing.Size(37, 13)
        Me.lblClave.TabIndex = 10
        Me.lblClave.Text = "Clave:"
        '
        'txtClave
        '
        Me.txtClave.Location = New System.Drawing.Point(160, 153)
        Me.txtClave.MaxLength = 50
        Me.txtClave.Name = "txtClave"
        Me.txtClave.Size = New System.Drawing.Size(180, 20)
        Me.txtClave.TabIndex = 11
        Me.txtClave.UseSystemPasswordChar = True
        '
        'chkUsaEcom
        '
        Me.chkUsaEcom.AutoSize = True
        Me.chkUsaEcom.Location = New System.Drawing.Point(15, 185)
        Me.chkUsaEcom.Name = "chkUsaEcom"
        Me.chkUsaEcom.Size = New System.Drawing.Size(300, 17)
        Me.chkUsaEcom.TabIndex = 12
        Me.chkUsaEcom.Text = "Esta mutual informa los descuentos por haberes a ECOM"
        Me.chkUsaEcom.UseVisualStyleBackColor = True
        '
        'chkAutomatica
        '
        Me.chkAutomatica.AutoSize = True
        Me.chkAutomatica.Location = New System.Drawing.Point(35, 207)
        Me.chkAutomatica.Name = "chkAutomatica"
        Me.chkAutomatica.Size = New System.Drawing.Size(255, 17)
        Me.chkAutomatica.TabIndex = 13
        Me.chkAutomatica.Text = "Enviar automáticamente al facturar a un asociado"
        Me.chkAutomatica.UseVisualStyleBackColor = True
        '
        'lblEstado
        '
        Me.lblEstado.AutoSize = True
        Me.lblEstado.Location = New System.Drawing.Point(12, 237)
        Me.lblEstado.Name = "lblEstado"
        Me.lblEstado.Size = New System.Drawing.Size(0, 13)
        Me.lblEstado.TabIndex = 14
        '
        'btnProbar
        '
        Me.btnProbar.Location = New System.Drawing.Point(15, 262)
        Me.btnProbar.Name = "btnProbar"
        Me.btnProbar.Size = New System.Drawing.Size(110, 26)
        Me.btnProbar.TabIndex = 15
        Me.btnProbar.Text = "Probar conexión"
        Me.btnProbar.UseVisualStyleBackColor = True
        '
        'btnAceptar
        '
        Me.btnAceptar.Location = New System.Drawing.Point(265, 262)
        Me.btnAceptar.Name = "btnAceptar"
        Me.btnAceptar.Size = New System.Drawing.Size(85, 26)
        Me.btnAceptar.TabIndex = 16
        Me.btnAceptar.Text = "Aceptar"
        Me.btnAceptar.UseVisualStyleBackColor = True
        '
        'btnCancelar
        '
        Me.btnCancelar.Location = New System.Drawing.Point(356, 262)
        Me.btnCancelar.Name = "btnCancelar"
        Me.btnCancelar.Size = New System.Drawing.Size(85, 26)
        Me.btnCancelar.TabIndex = 17
        Me.btnCancelar.Text = "Cancelar"
        Me.btnCancelar.UseVisualStyleBackColor = True
        '
        'DlgCredencialesEcom
        '
        Me.AcceptButton = Me.btnAceptar
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancelar
        Me.ClientSize = New System.Drawing.Size(456, 301)
        Me.Controls.Add(Me.btnCancelar)
        Me.Controls.Add(Me.btnAceptar)
        Me.Controls.Add(Me.btnProbar)
        Me.Controls.Add(Me.lblEstado)
        Me.Controls.Add(Me.chkAutomatica)
        Me.Controls.Add(Me.chkUsaEcom)
        Me.Controls.Add(Me.txtClave)
        Me.Controls.Add(Me.lblClave)
        Me.Controls.Add(Me.txtUsuario)
        Me.Controls.Add(Me.lblUsuario)
        Me.Controls.Add(Me.txtProveedorServicios)
        Me.Controls.Add(Me.lblProveedorServicios)
        Me.Controls.Add(Me.txtJurisdiccion)
        Me.Controls.Add(Me.lblJurisdiccion)
        Me.Controls.Add(Me.txtAsociacion)
        Me.Controls.Add(Me.lblAsociacion)
        Me.Controls.Add(Me.txtUrl)
        Me.Controls.Add(Me.lblUrl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DlgCredencialesEcom"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Configuración de ECOM Chaco"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblUrl As Label
    Friend WithEvents txtUrl As TextBox
    Friend WithEvents lblAsociacion As Label
    Friend WithEvents txtAsociacion As TextBox
    Friend WithEvents lblJurisdiccion As Label
    Friend WithEvents txtJurisdiccion As TextBox
    Friend WithEvents lblProveedorServicios As Label
    Friend WithEvents txtProveedorServicios As TextBox
    Friend WithEvents lblUsuario As Label
    Friend WithEvents txtUsuario As TextBox
    Friend WithEvents lblClave As Label
    Friend WithEvents txtClave As TextBox
    Friend WithEvents chkUsaEcom As CheckBox
    Friend WithEvents chkAutomatica As CheckBox
    Friend WithEvents lblEstado As Label
    Friend WithEvents btnProbar As Button
    Friend WithEvents btnAceptar As Button
    Friend WithEvents btnCancelar As Button
End Class
