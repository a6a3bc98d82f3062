''' <summary>Los trabajos que hablan con ECOM, contra el stand-in del portal.</summary>
Public Class PortalTests
    Inherits Base

    Private Const DNI As Integer = 20111222   ' agente de jurisdiccion 21 con sueldo 300.000 (cupo 150.000) en agentes.txt

    <Fact>
    Public Sub ProbarConexionEntraConLasCredencialesYRechazaUnaClaveEquivocada()
        ' The portal's Url is passed directly, with the same operator and association code "92" in
        ' both calls, so only the key differs between the accepted login and the refused one.
        Dim p = Portal()
        Assert.True(New ClsEcomWeb(p.Url, "OPERADOR", "CLAVE", "92").Login())
        Assert.False(New ClsEcomWeb(p.Url, "OPERADOR", "OTRA", "92").Login())
    End Sub

    <Fact>
    Public Sub EnviarDejaEnviadaLaAceptadaConLosDatosEnviadosYConErrorLaQueNoTieneCupo()
        Portal()
        ' The first operation, 1000.5 in 3 cuotas, must be accepted; the second asks 200000
        ' against the agent's cupo of 150000, so the portal refuses it for lack of cupo.
        Dim aceptada = Encolada(DNI, "00003285", cuota:=1000.5D, cuotas:=3)
        Dim sinCupo = Encolada(DNI, "00003286", cuota:=200000D)
        Dim envio As New ClsEnvioEcom

        ' Both operations go in one Enviar call, and its Enviadas and Fallidas counters end with
        ' one each.
        envio.Enviar(Cliente, {aceptada, sinCupo}.ToList)

        Assert.Equal("ENVIADA", Operacion(aceptada.id).estado)
        Assert.StartsWith("La operacion fue grabada", Operacion(aceptada.id).respuesta)
        Assert.Equal("ERROR", Operacion(sinCupo.id).estado)
        Assert.Contains("sin cupo", Operacion(sinCupo.id).respuesta)
        Assert.Equal(1, envio.Enviadas)
        Assert.Equal(1, envio.Fallidas)
        Dim vto = aceptada.vencimiento
        Dim grabada = ControlPortal("/control/operaciones")
        ' The portal records the form as name=value pairs; 1000.5 is split into the whole part
        ' txtImpCuota=1000 and the cents txtDecimal=50, and the due date goes as separate day,
        ' month and year fields.
        For Each campo In {"txtComprobante=00003285", "txtProveedor=1234", "txtNDoc=" & DNI, "txtnJuri=21", "txtnAso=92", "txtConceptos=001",
                           "txtDia=" & vto.Day, "txtMes=" & vto.Month, "txtAnio=" & vto.Year, "txtImpCuota=1000", "txtDecimal=50", "txtCantCuotas=3"}
            Assert.Contains(campo, grabada)
        Next
        ' The refused operation leaves no trace in what the portal recorded.
        Assert.DoesNotContain("00003286", grabada)
    End Sub

    <Fact>
    Public Sub ConECOMCaidoLasOperacionesRebotanYElEnvioSeCortaALasTresSeguidas()
        Portal()
        ' Four queued operations for the same agent, comprobantes 00001001 to 00001004.
        Dim ops = Enumerable.Range(1, 4).Select(Function(i) Encolada(DNI, "0000100" & i)).ToList
        Dim cli = Cliente()
        Assert.True(cli.Login())
        ' The portal is marked down only after the login succeeds, so the failures come from
        ' sending, not from entering.
        ControlPortal("/control?caido=1")
        Dim envio As New ClsEnvioEcom

        Dim resumen = envio.Enviar(cli, ops)

        ' The fourth is never tried and stays PENDIENTE, because the send stops after three
        ' bounces in a row.
        Assert.Equal({"REBOTADA", "REBOTADA", "REBOTADA", "PENDIENTE"}, ops.Select(Function(o) Operacion(o.id).estado).ToArray)
        Assert.True(envio.Cortado)
        Assert.Equal(3, envio.Rebotadas)
        Assert.Contains("El envio se corto porque ECOM no responde", resumen)

        ' Cuando ECOM vuelve, lo que se envia queda enviado.
        ControlPortal("/control?caido=0")
        ' The same ClsEnvioEcom instance is reused once the portal is back, and its earlier cut
        ' does not block this send.
        envio.Enviar(cli, {ops(3)}.ToList)
        Assert.Equal("ENVIADA", Operacion(ops(3).id).estado)
    End Sub

    <Fact>
    Public Sub SimularDesdeLaColaLlegaHastaGrabarSinGrabarNada()
        Portal()
        Encolada(DNI, "00003285")
        ' A Dialogos with no queued answers records and closes each new modal form, so the
        ' simulation's report cannot block the click.
        Using frm As New FrmEnvioMasivoEcom, dlg As New Dialogos()
            frm.Show()
            frm.chkTodas.Checked = True
            frm.btnBuscar.PerformClick()
            frm.mnuSimular.PerformClick()

            ' Exactly one modal dialog may appear, and it must hold the whole simulation report.
            Dim texto = Assert.Single(dlg.Textos)
            Assert.Contains("P008_03: NO ENVIADO (simulacion)", texto)
            Assert.Contains("txtComprobante   = 00003285", texto)
            Assert.Contains("Simulacion completa", texto)
        End Using
        ' An empty list of recorded operations shows the simulation stopped before saving.
        Assert.Equal("", ControlPortal("/control/operaciones"))
    End Sub

    <Fact>
    Public Sub ElCupoSaleDeLaTablaDeCuposYSinEllaDeLosPeriodosMensuales()
        Portal()
        Dim op = Encolada(DNI, "00003285", cuota:=1000D)
        ' The due date is replaced by the one VencimientoEcom derives from today before the alta
        ' is sent directly.
        op.vencimiento = ecom_alta.VencimientoEcom(Date.Today)
        Assert.True(Cliente.AltaOperacion(op).Exito)

        Dim cupo = Cliente.ObtenerCupo(DNI, 1, "21")
        ' With the cupo table on, the summary option answers: 150000 total less 1000 used leaves
        ' 149000, and 149000 / 150000 is 99.33 percent at two places.
        Assert.Equal(ClsEcomWeb.OPC_RESUMEN, cupo.Origen)
        Assert.Equal(150000D, cupo.CupoTotal)
        Assert.Equal(1000D, cupo.SubtotalUsado)
        Assert.Equal(149000D, cupo.CupoDisponible)
        Assert.Equal(99.33D, cupo.PorcentajeDisponible)
        Assert.Equal("POLICIA DEL CHACO", cupo.JurisdiccionNombre)

        ' Turning the table off makes ObtenerCupo fall back to the monthly periods option, whose
        ' available figure is expected to be 148999.
        ControlPortal("/control?tabla_cupos=0")
        cupo = Cliente.ObtenerCupo(DNI, 1, "21")
        Assert.Equal(ClsEcomWeb.OPC_CUPO, cupo.Origen)
        Assert.Equal(150000D, cupo.CupoTotal)
        Assert.Equal(1000D, cupo.SubtotalUsado)
        Assert.Equal(148999D, cupo.CupoDisponible)

        ' La jurisdiccion 2 del agente viene despues de la 21 en la pagina.
        cupo = Cliente.ObtenerCupo(DNI, 1, "2")
        ' Jurisdiction 2 must get its own cupo of 50000 with nothing used, not the figures of
        ' jurisdiction 21.
        Assert.Equal(50000D, cupo.CupoTotal)
        Assert.Equal(0D, cupo.SubtotalUsado)
    End Sub

    <Fact>
    Public Sub ProbarConexionMuestraLasOperacionesDelAgente()
        Portal()
        Cliente.AltaOperacion(Encolada(DNI, "00003285"))
        Using dlg As New DlgPruebaEcom
            dlg.Show()
            dlg.txtDni.Text = DNI.ToString
            ' The button reads the DNI typed in txtDni and writes the agent's name and operations
            ' into txtResultado.
            dlg.btnOperaciones.PerformClick()
            Dim resultado = dlg.txtResultado.Text
            Assert.Contains("GOMEZ JUAN CARLOS", resultado)
            Assert.Contains("00003285", resultado)
        End Using
    End Sub

    <Fact>
    Public Sub ConCargaAutomaticaLaVentaSeEncolaYSeEnviaAlFacturar()
        Portal()
        ' With automatic loading on, processing the sale must both queue the operation and send
        ' it, with no separate send step.
        ClsEcomConfig.SetCargaAutomatica(True)
        Dim fac = CargarFactura(Factura(Asociado(DNI), tipo:="VENTA"))

        ClsAltaEcom.ProcesarVenta(fac)

        ' Exactly one ecom_alta row is linked to the invoice, and it is already ENVIADA.
        Dim op = Assert.Single(ecom_alta.FillListByFactura(fac.id, Conn))
        Assert.Equal("ENVIADA", op.estado)
        Assert.Contains("txtComprobante=00003285", ControlPortal("/control/operaciones"))
    End Sub

    <Fact>
    Public Sub LaBajaQuitaLaOperacionDeSuComprobanteYAvisaSiNoLaEncuentra()
        Portal()
        Cliente.AltaOperacion(Encolada(DNI, "00003285"))

        Dim desconocida = Cliente.BajaOperacion(DNI, 1, "21", "999")
        Assert.False(desconocida.Exito)
        Assert.Equal("No se encontro en ECOM la operacion con comprobante 999 para dar de baja.", desconocida.Mensaje)

        ' The comprobante is passed as 3285 while the alta used 00003285, and the baja still finds
        ' and removes it, leaving the portal's list empty.
        Dim baja = Cliente.BajaOperacion(DNI, 1, "21", "3285")
        Assert.True(baja.Exito, baja.Mensaje)
        Assert.Equal("", ControlPortal("/control/operaciones"))
    End Sub

    <Fact>
    Public Sub SiLaSesionVenceEnMedioDelAltaVuelveAEntrarYLaGrabaUnaSolaVez()
        Portal()
        Dim cli = Cliente()
        Assert.True(cli.Login())
        ControlPortal("/control?expirar_en=3")   ' vence justo al grabar (P008_03)

        Dim res = cli.AltaOperacion(Encolada(DNI, "00003285"))

        Assert.True(res.Exito, res.Mensaje)
        ' Splitting on line feeds and dropping empty entries must leave one line: after logging in
        ' again the alta is not recorded twice.
        Assert.Single(ControlPortal("/control/operaciones").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries))
    End Sub

End Class
