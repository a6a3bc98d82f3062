''' <summary>El arranque del modulo y la configuracion de ECOM.</summary>
Public Class ArranqueTests
    Inherits Base

    ''' <summary>
    ''' Base empties parametro before each test, so the form opens with USA_ECOM unset and no queued
    ''' operations; the warning label must be visible and the grid empty.
    ''' </summary>
    <Fact>
    Public Sub ElArranqueMuestraLaColaVaciaConElAvisoDeUsaEcomApagado()
        Using frm As New FrmEnvioMasivoEcom
            frm.Show()
            ' Processes pending window messages so that anything queued while showing the form has
            ' run before its controls are read.
            Application.DoEvents()
            Dim aviso = frm.lblAvisoParametro
            Assert.True(aviso.Visible)
            Assert.StartsWith("USA_ECOM está apagado", aviso.Text)
            Assert.Equal(0, frm.dgvOperaciones.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub LaConfiguracionGuardadaSeLeeIgualYLaClaveQuedaCifrada()
        ' The six settings are saved in one call and the two flags separately; ECOM_CLAVE must be
        ' stored with the "enc:" prefix while Clave still returns the plain text, and reopening
        ' DlgCredencialesEcom must show the saved values.
        ClsEcomConfig.Guardar("http://127.0.0.1:8089", "92", "21", "OPERADOR", "clave secreta", "1234")
        ClsEcomConfig.SetUsaEcom(True)
        ClsEcomConfig.SetCargaAutomatica(True)

        Assert.Equal("http://127.0.0.1:8089", ClsEcomConfig.Url)
        Assert.Equal("92", ClsEcomConfig.Asociacion)
        Assert.Equal("21", ClsEcomConfig.JurisdiccionDefecto)
        Assert.Equal("OPERADOR", ClsEcomConfig.Usuario)
        Assert.Equal("1234", ClsEcomConfig.ProveedorServicios)
        Assert.True(ClsEcomConfig.UsaEcom)
        Assert.True(ClsEcomConfig.CargaAutomatica)
        Assert.True(ClsEcomConfig.EstaConfigurado)
        Dim guardada = CStr(Sql("SELECT valor FROM parametro WHERE nombre='ECOM_CLAVE'"))
        Assert.StartsWith("enc:", guardada)
        Assert.Equal("clave secreta", ClsEcomConfig.Clave)

        ' La pantalla de configuracion muestra lo guardado al abrirla de nuevo.
        Using dlg As New DlgCredencialesEcom
            dlg.Show()
            Application.DoEvents()
            Assert.Equal("http://127.0.0.1:8089", dlg.txtUrl.Text)
            Assert.Equal("clave secreta", dlg.txtClave.Text)
            Assert.True(dlg.chkAutomatica.Checked)
        End Using
    End Sub

End Class
