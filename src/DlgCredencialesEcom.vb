' Edits the stored ECOM connection settings: it loads them from ClsEcomConfig into the controls,
' checks that the required fields are filled, tries a login with the values as typed, and saves
' them back. Both buttons run Validar and then Probar, which builds a ClsEcomWeb from the current
' text boxes rather than the stored settings, so the test reflects unsaved edits. Accept saves
' only when the login succeeds or the user confirms saving rejected data. While the login runs,
' the form is disabled and shows a wait cursor.
Imports modEntities

''' <summary>
''' Formulario "Configuracion de ECOM Chaco". Permite editar las
''' credenciales de conexion (URL, nro de asociacion, usuario y clave) y
''' probar la conexion contra el portal antes de guardar.
''' </summary>
Public Class DlgCredencialesEcom

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Fills every control from the stored settings. RefrescarAutomatica runs after both check
    ''' boxes are set, so a stored CargaAutomatica of True with UsaEcom False comes up unchecked and
    ''' disabled.
    ''' </summary>
    Private Sub DlgCredencialesEcom_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        modEstilos.ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)

        txtUrl.Text = ClsEcomConfig.Url
        txtAsociacion.Text = ClsEcomConfig.Asociacion
        txtJurisdiccion.Text = ClsEcomConfig.JurisdiccionDefecto
        txtProveedorServicios.Text = ClsEcomConfig.ProveedorServicios
        txtUsuario.Text = ClsEcomConfig.Usuario
        txtClave.Text = ClsEcomConfig.Clave
        chkUsaEcom.Checked = ClsEcomConfig.UsaEcom
        chkAutomatica.Checked = ClsEcomConfig.CargaAutomatica
        RefrescarAutomatica()
        lblEstado.Text = ""

    End Sub

    ''' <summary>La carga automatica solo aplica si la mutual usa ECOM.</summary>
    Private Sub RefrescarAutomatica()
        chkAutomatica.Enabled = chkUsaEcom.Checked
        ' Turning UsaEcom off clears automatic loading, so saving then writes False for it.
        ' Turning UsaEcom back on does not restore the earlier value.
        If Not chkUsaEcom.Checked Then chkAutomatica.Checked = False
    End Sub

    Private Sub chkUsaEcom_CheckedChanged(sender As Object, e As EventArgs) Handles chkUsaEcom.CheckedChanged
        RefrescarAutomatica()
    End Sub

    ''' <summary>Valida que estén cargados los datos mínimos para conectar.</summary>
    Private Function Validar() As Boolean

        ' URL, association and user are trimmed, so whitespace-only input is rejected. The
        ' password at 66 is not trimmed, so spaces count as a value.
        If txtUrl.Text.Trim = "" Then
            MessageBox.Show("Indique la URL del portal de ECOM.",
                            "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtUrl.Focus()
            Return False
        End If

        If txtAsociacion.Text.Trim = "" Then
            MessageBox.Show("Indique el nro de asociacion de la mutual en ECOM.",
                            "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtAsociacion.Focus()
            Return False
        End If

        If txtUsuario.Text.Trim = "" Then
            MessageBox.Show("Indique el usuario de ECOM.",
                            "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtUsuario.Focus()
            Return False
        End If

        If txtClave.Text = "" Then
            MessageBox.Show("Indique la clave de ECOM.",
                            "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtClave.Focus()
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Prueba la conexion contra ECOM con los datos ingresados,
    ''' sin tocar el formulario: devuelve True si logueo correctamente.
    ''' </summary>
    Private Function Probar() As Boolean
        ' The password goes through untrimmed, matching what Guardar stores. Any exception from
        ' the constructor or from Login reaches the caller, which tells a connection failure apart
        ' from a False rejection.
        Dim sesion As New ClsEcomWeb(txtUrl.Text.Trim,
                                     txtUsuario.Text.Trim,
                                     txtClave.Text,
                                     txtAsociacion.Text.Trim)
        Return sesion.Login()
    End Function

    Private Sub btnProbar_Click(sender As Object, e As EventArgs) Handles btnProbar.Click

        If Not Validar() Then Exit Sub

        ' Login runs on the UI thread, so disabling the form blocks repeat clicks until the
        ' Finally block restores it.
        Me.Cursor = Cursors.WaitCursor
        Me.Enabled = False

        Try
            If Probar() Then
                lblEstado.ForeColor = Color.Green
                lblEstado.Text = "Conexion correcta."
            Else
                lblEstado.ForeColor = Color.Red
                lblEstado.Text = "ECOM rechazo el usuario o la clave."
            End If

        Catch ex As Exception
            lblEstado.ForeColor = Color.Red
            lblEstado.Text = "No se pudo conectar: " & ex.Message

        Finally
            Me.Enabled = True
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click

        If Not Validar() Then Exit Sub

        Me.Cursor = Cursors.WaitCursor
        Me.Enabled = False

        Dim logueo As Boolean
        Try
            logueo = Probar()
        Catch ex As Exception
            ' The form is restored before the message, and the method exits without offering to
            ' save. Only a clean False from Login leads to the save prompt.
            Me.Enabled = True
            Me.Cursor = Cursors.Default
            MessageBox.Show("No se pudo conectar con ECOM: " & ex.Message,
                            "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End Try
        Me.Enabled = True
        Me.Cursor = Cursors.Default

        If Not logueo Then
            ' Button2 (No) is the default, so pressing Enter does not store credentials that ECOM
            ' rejected.
            If MessageBox.Show("ECOM no acepto estos datos. ¿Guardarlos igual?",
                               "Atencion", MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                               MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
                Exit Sub
            End If
        End If

        Try
            ' Arguments follow Guardar's order: jurisdiction comes before user, and the service
            ' provider comes last.
            ClsEcomConfig.Guardar(txtUrl.Text.Trim,
                                  txtAsociacion.Text.Trim,
                                  txtJurisdiccion.Text.Trim,
                                  txtUsuario.Text.Trim,
                                  txtClave.Text,
                                  txtProveedorServicios.Text.Trim)
            ' The flags are written in separate calls after Guardar. If any of them throws, the
            ' dialog stays open, and calls already made are not undone here.
            ClsEcomConfig.SetUsaEcom(chkUsaEcom.Checked)
            ClsEcomConfig.SetCargaAutomatica(chkAutomatica.Checked)
        Catch ex As Exception
            MessageBox.Show("No se pudo guardar la configuracion: " & ex.Message,
                            "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        ' OK tells a ShowDialog caller that the settings were saved.
        DialogResult = DialogResult.OK
        Close()

    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        ' Nothing is written, and any edits in the controls are discarded.
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

End Class
