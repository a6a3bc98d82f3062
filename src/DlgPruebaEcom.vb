' Test dialog for the ECOM connection. On load the form is filled with default test values, and
' ArmarOperacion turns the controls into an ecom_alta. Each action button validates, gets a client
' from ClsEcomConfig.CrearCliente(True) and calls one client method. Simulate, quota and
' operations share one pattern: a wait cursor and a disabled form during the call, the result text
' in txtResultado and a coloured status in lblAviso, with the form re-enabled in Finally. The
' configure button reloads jurisdiction and provider from ClsEcomConfig after the credentials
' dialog closes.
Imports modEntities
Imports modFunciones
Imports modEstilos

''' <summary>
''' Diálogo de pruebas de conexión con ECOM: permite simular un alta de
''' comisión (sin confirmarla) y consultar el cupo y las operaciones de un
''' agente. NO carga, modifica ni da de baja nada en ECOM.
''' </summary>
Public Class DlgPruebaEcom

    Private Sub DlgPruebaEcom_Load(sender As Object, e As EventArgs) _
        Handles MyBase.Load
        ClsEstilo.AplicarEstilo(Me, ClsVariablesSesion.Instancia)

        ' Items are KeyValuePair objects, so the combo shows Value while ArmarOperacion reads Key
        ' through DirectCast. Setting SelectedIndex to 0 starts the form with DNI selected.
        cboTipoDoc.Items.Add(New KeyValuePair(Of Integer, String)(1, "DNI"))
        cboTipoDoc.Items.Add(New KeyValuePair(Of Integer, String)(2, "LC"))
        cboTipoDoc.Items.Add(New KeyValuePair(Of Integer, String)(3, "LE"))
        cboTipoDoc.DisplayMember = "Value"
        cboTipoDoc.ValueMember = "Key"
        cboTipoDoc.SelectedIndex = 0

        ' Jurisdiction and provider come from ClsEcomConfig, and btnConfigurar_Click reloads them
        ' the same way after credentials change.
        txtJurisdiccion.Text = ClsEcomConfig.JurisdiccionDefecto
        txtProveedor.Text = ClsEcomConfig.ProveedorServicios
        txtComprobante.Text = "99999999"
        txtDescripcion.Text = "PRUEBA"
        txtImporte.Text = "1,00"
        txtCuotas.Text = "1"
        txtSucursal.Text = "001"
        ' The due date is getUltimoDiaDelMes applied to today plus one month.
        dtpVencimiento.Value = FuncUtiles.getUltimoDiaDelMes(DateTime.Today.AddMonths(1))
        txtResultado.Text = ""
    End Sub

    ''' <summary>Arma una operación de prueba a partir de los controles.</summary>
    Private Function ArmarOperacion() As ecom_alta
        ' Val yields 0 for empty or non-numeric text, so a blank DNI becomes 0 instead of
        ' throwing. Validar rejects that case before any button builds the operation.
        Dim oAlta As New ecom_alta With {
            .dni = CInt(Val(txtDni.Text))
        }
        With oAlta
            .tipo_doc = DirectCast(cboTipoDoc.SelectedItem, KeyValuePair(Of Integer, String)).Key
            .jurisdiccion = ecom_alta.JurisdiccionEcom(txtJurisdiccion.Text)
            .concepto = txtSucursal.Text.Trim
            .proveedor = txtProveedor.Text.Trim
            .comprobante = txtComprobante.Text.Trim
            .descripcion = txtDescripcion.Text.Trim
            .nro_cuotas = CInt(Val(txtCuotas.Text))
            .vencimiento = dtpVencimiento.Value.Date
            ' Every dot is first turned into a comma, then every comma into a dot, so either
            ' separator reaches Val as a dot: "1,00" becomes "1.00" and Val returns 1. Entero and
            ' Deci start as 0 and "00" and are copied to the operation after PartirImporte
            ' returns.
            Dim Entero As Integer = 0
            Dim Deci As String = "00"
            ' Val sólo reconoce el punto como separador decimal
            ecom_alta.PartirImporte(CDec(Val(txtImporte.Text _
                .Replace(".", ",").Replace(",", "."))), Entero, Deci)
            .entero = Entero
            .deci = Deci
        End With
        Return oAlta
    End Function

    ''' <summary>Validaciones mínimas de la operación de prueba.</summary>
    Private Function Validar() As Boolean
        ' One test, Val <= 0, catches empty, non-numeric and negative documents.
        If Val(txtDni.Text) <= 0 Then
            MessageBox.Show("Indique el documento del agente.", "Atención" _
                , MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtDni.Focus()
            Return False
        End If
        ' Only the document and the jurisdiction are checked; importe, cuotas and the other fields
        ' go to ArmarOperacion as typed.
        If txtJurisdiccion.Text.Trim = "" Then
            MessageBox.Show("Indique la jurisdicción.", "Atención" _
                , MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtJurisdiccion.Focus()
            Return False
        End If
        Return True
    End Function

    Private Sub btnSimular_Click(sender As Object, e As EventArgs) _
        Handles btnSimular.Click
        If Not Validar() Then Exit Sub
        ' Validation runs before a client is created, and a Nothing client ends the click without
        ' touching the result fields.
        Dim oCli As ClsEcomWeb = ClsEcomConfig.CrearCliente(True)
        If oCli Is Nothing Then Exit Sub
        Cursor = Cursors.WaitCursor
        ' Disabling the whole form blocks a second click while the remote call runs. Finally
        ' restores the form and the cursor even when the call throws.
        Enabled = False
        Try
            Dim oSim As ClsEcomSimulacion = oCli.SimularAlta(ArmarOperacion)
            txtResultado.Text = oSim.ToString
            ' The simulation's success or failure comes back in oSim, so only exceptions reach the
            ' Catch block.
            lblAviso.ForeColor = If(oSim.Exito, Color.Green, Color.DarkRed)
            lblAviso.Text = If(oSim.Exito _
                , "Simulación completa. NO se cargó nada en ECOM." _
                , "La simulación no llegó al final: " & oSim.Mensaje)
        Catch ex As Exception
            ' The full exception text goes to the result box and only the short message goes to
            ' the label.
            txtResultado.Text = ex.ToString
            lblAviso.ForeColor = Color.DarkRed
            lblAviso.Text = "Error: " & ex.Message
        Finally
            Enabled = True
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub btnCupo_Click(sender As Object, e As EventArgs) _
        Handles btnCupo.Click
        If Not Validar() Then Exit Sub
        Dim oCli As ClsEcomWeb = ClsEcomConfig.CrearCliente(True)
        If oCli Is Nothing Then Exit Sub
        Cursor = Cursors.WaitCursor
        Enabled = False
        Try
            ' Only dni, tipo_doc and jurisdiccion of the built operation are passed to the quota
            ' query.
            Dim oAlta As ecom_alta = ArmarOperacion()
            Dim oCupo As ClsEcomCupo = oCli.ObtenerCupo(oAlta.dni, oAlta.tipo_doc _
                                                        , oAlta.jurisdiccion)
            txtResultado.Text = oCupo.ToString
            lblAviso.ForeColor = Color.Green
            lblAviso.Text = "Consulta de cupo (sólo lectura)."
        Catch ex As Exception
            txtResultado.Text = ex.ToString
            lblAviso.ForeColor = Color.DarkRed
            lblAviso.Text = "Error: " & ex.Message
        Finally
            Enabled = True
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub btnOperaciones_Click(sender As Object, e As EventArgs) _
        Handles btnOperaciones.Click
        If Not Validar() Then Exit Sub
        Dim oCli As ClsEcomWeb = ClsEcomConfig.CrearCliente(True)
        If oCli Is Nothing Then Exit Sub
        Cursor = Cursors.WaitCursor
        Enabled = False
        Try
            Dim oAlta As ecom_alta = ArmarOperacion()
            ' ConsultarOperaciones returns plain text, which is shown unchanged.
            Dim ops As String = oCli.ConsultarOperaciones(oAlta.dni, oAlta.tipo_doc _
                                                          , oAlta.jurisdiccion)
            txtResultado.Text = ops
            lblAviso.ForeColor = Color.Green
            lblAviso.Text = "Operaciones del agente (sólo lectura)."
        Catch ex As Exception
            txtResultado.Text = ex.ToString
            lblAviso.ForeColor = Color.DarkRed
            lblAviso.Text = "Error: " & ex.Message
        Finally
            Enabled = True
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub btnConfigurar_Click(sender As Object, e As EventArgs) _
        Handles btnConfigurar.Click
        Using dlg As New DlgCredencialesEcom
            dlg.ShowDialog(Me)
        End Using
        ' These fields are reloaded from ClsEcomConfig however the credentials dialog was closed,
        ' replacing any values typed by hand.
        txtJurisdiccion.Text = ClsEcomConfig.JurisdiccionDefecto
        txtProveedor.Text = ClsEcomConfig.ProveedorServicios
    End Sub

    Private Sub btnCerrar_Click(sender As Object, e As EventArgs) _
        Handles btnCerrar.Click
        Close()
    End Sub

End Class
