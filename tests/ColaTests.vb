''' <summary>La cola de operaciones: los enganches de la facturacion y la pantalla de envio.</summary>
Public Class ColaTests
    Inherits Base

    ''' <summary>
    ''' Returns the descriptions of the ECOM SIN INFORMAR log rows in insertion order, so the Nth
    ''' rejected invoice can be matched against the Nth entry.
    ''' </summary>
    Private Shared Function Logs() As List(Of String)
        Dim R As New List(Of String)
        Using cmd As New MySqlCommand("SELECT descripcion FROM log WHERE tipo='ECOM SIN INFORMAR' ORDER BY id", Conn), dr = cmd.ExecuteReader
            While dr.Read
                R.Add(dr.GetString(0))
            End While
        End Using
        Return R
    End Function

    ''' <summary>
    ''' Base empties parametro, so USA_ECOM is off here; neither ProcesarVenta nor EncolarVenta may
    ''' add an ecom_alta row or a log entry.
    ''' </summary>
    <Fact>
    Public Sub ConUsaEcomApagadoLaFacturacionNoEncolaNada()
        Dim fac = CargarFactura(Factura(Asociado(20111222)))
        ClsAltaEcom.ProcesarVenta(fac)
        ClsAltaEcom.EncolarVenta(fac)
        Assert.Equal(0L, CLng(Sql("SELECT COUNT(*) FROM ecom_alta")))
        Assert.Empty(Logs)
    End Sub

    ''' <summary>
    ''' Worked values the queue must derive: invoice "001-00003285" gives comprobante "00003285";
    ''' supplier legajo 1234567 gives proveedor "34567"; an ORDEN BENEFICIO gets descripcion "OC"
    ''' plus invoice number and legajo; due date 2027-02-10 moves to the month end, 2027-02-28; and
    ''' 1000 over 3 instalments is stored as entero 333 and deci "34".
    ''' </summary>
    <Fact>
    Public Sub UnaOrdenDeBeneficioEnCuentaCorrienteQuedaPendienteConSusDatos()
        ClsEcomConfig.SetUsaEcom(True)
        Sql("INSERT INTO proveedor (legajo) VALUES (1234567)")
        Dim fac = CargarFactura(Factura(Asociado(20111222), importe:=1000D, cuotas:=3, vencimiento:=New Date(2027, 2, 10), proveedorId:=1))

        ClsAltaEcom.EncolarVenta(fac)

        Dim op = Assert.Single(ecom_alta.FillListByFactura(fac.id, Conn))
        Assert.Equal("PENDIENTE", op.estado)
        Assert.Equal("DNI 20111222", op.v_Documento)
        Assert.Equal(1, op.tipo_doc)
        Assert.Equal("21", op.jurisdiccion)
        Assert.Equal("GOMEZ JUAN", op.nya)
        Assert.Equal("001", op.concepto)
        Assert.Equal("34567", op.proveedor)
        Assert.Equal("00003285", op.comprobante)
        Assert.Equal("OC001-00003285-1234567", op.descripcion)
        Assert.Equal(3, op.nro_cuotas)
        Assert.Equal(New Date(2027, 2, 28), op.vencimiento)
        Assert.Equal(333, op.entero)
        Assert.Equal("34", op.deci)
        Assert.Equal(2, op.usuario_id)
    End Sub

    ''' <summary>
    ''' Precedence is the entity's own CLIENTE.JURISDICCION, then the cliente_asociado row inserted
    ''' first here ("029 - EDUCACION" over "021 - POLICIA"), then the configured default ("016 -
    ''' INSSSEP"); codes are stored without their name or leading zeros, giving "29" and "16".
    ''' </summary>
    <Fact>
    Public Sub LaJurisdiccionSaleDelAsociadoDespuesDelClienteAsociadoYDespuesDeLaDeDefecto()
        ClsEcomConfig.SetUsaEcom(True)
        ClsEcomConfig.Guardar("", "", "016 - INSSSEP", "", "", "4321")
        Dim conAsociado = Asociado(20111222, jurisdiccion:="")
        Sql("INSERT INTO cliente_asociado (entidad_id,jurisdiccion) VALUES (?p0,'029 - EDUCACION'), (?p0,'021 - POLICIA')", conAsociado)
        Dim sinNada = Asociado(27333444, jurisdiccion:="")

        ' Both are VENTA invoices, so each takes proveedor from the configured services supplier
        ' (4321) and a descripcion of "FC" plus the invoice number.
        ClsAltaEcom.EncolarVenta(CargarFactura(Factura(conAsociado, tipo:="VENTA", nro:="1-00000001")))
        ClsAltaEcom.EncolarVenta(CargarFactura(Factura(sinNada, tipo:="VENTA", nro:="1-00000002")))

        Assert.Equal({"29", "16"}, ecom_alta.FillListAEnviar(Conn, Nothing, Nothing, "", False, True).Select(Function(o) o.jurisdiccion).ToArray)
        Assert.Equal("FC1-00000001", Operacion(1).descripcion)
        Assert.Equal("4321", Operacion(1).proveedor)
    End Sub

    ''' <summary>
    ''' Each invoice in casos fails a single check, and the log must list them in the same order:
    ''' annulled, non-sale type, passport, no jurisdiction, no current-account payment, zero
    ''' importe, VENTA without ECOM_PROVEEDOR_SERVICIOS, and an unparseable number.
    ''' </summary>
    <Fact>
    Public Sub CadaRechazoDeLaEvaluacionQuedaEnElLogSalvoElDuplicado()
        ClsEcomConfig.SetUsaEcom(True)
        Dim ent = Asociado(20111222)
        Dim pasaporte = Asociado(5666777, tipoDoc:="PAS")
        Dim sinJurisdiccion = Asociado(27333444, jurisdiccion:="")
        ' Gives the last case a supplier with a legajo, so its only failure is the number "SIN
        ' NUMERO".
        Sql("INSERT INTO proveedor (legajo) VALUES (55)")
        Dim casos = {Factura(ent, anulado:=1), Factura(ent, tipo:="RECIBO"), Factura(pasaporte), Factura(sinJurisdiccion),
                     Factura(ent, cuotas:=0), Factura(ent, importe:=0D), Factura(ent, tipo:="VENTA"), Factura(ent, nro:="SIN NUMERO", proveedorId:=1)}
        For Each id In casos
            ClsAltaEcom.EncolarVenta(CargarFactura(id))
        Next

        Dim log = Logs()
        Assert.Equal(casos.Length, log.Count)
        Assert.EndsWith("La factura esta anulada.", log(0))
        Assert.EndsWith("El comprobante es 'RECIBO': a ECOM solo se informan VENTA y ORDEN BENEFICIO.", log(1))
        Assert.EndsWith("El tipo de documento 'PAS' no se puede mapear a ECOM (espera DNI, LC o LE).", log(2))
        Assert.Contains("no tiene cargada la caracteristica CLIENTE.JURISDICCION", log(3))
        Assert.EndsWith("La factura no tiene pago en cuenta corriente, asi que no se descuenta por haberes.", log(4))
        Assert.Contains("El importe de la cuota es 0", log(5))
        Assert.EndsWith("Falta configurar ECOM_PROVEEDOR_SERVICIOS (legajo a informar en ventas de servicios).", log(6))
        Assert.EndsWith("No se pudo sacar el nro de comprobante de 'SIN NUMERO'.", log(7))

        ' Una factura valida encolada dos veces: la segunda vez no encola ni deja log.
        ClsEcomConfig.Guardar("", "", "", "", "", "1234")
        ' With the services supplier configured the VENTA passes; enqueuing it twice leaves one
        ' row and adds no log entry, so a duplicate is skipped silently.
        Dim buena = CargarFactura(Factura(ent, tipo:="VENTA"))
        ClsAltaEcom.EncolarVenta(buena)
        ClsAltaEcom.EncolarVenta(buena)
        Assert.Single(ecom_alta.FillListByFactura(buena.id, Conn))
        Assert.Equal(casos.Length, Logs.Count)
    End Sub

    <Fact>
    Public Sub ActualizarComprobanteReescribeLaNoEnviadaYDejaLaEnviada()
        Dim fac = CargarFactura(Factura(Asociado(20111222), tipo:="VENTA", nro:="002-00000777"))
        Dim pendiente = Encolada(20111222, "00000001", descripcion:="FC viejo")
        Dim enviada = Encolada(20111222, "00000002", estado:="ENVIADA", descripcion:="FC viejo")

        ' ActualizarComprobante returns True and rewrites only an unsent row: "002-00000777"
        ' becomes comprobante "00000777" and descripcion "FC002-00000777"; for the ENVIADA row it
        ' returns False and "00000002" stays.
        Assert.True(ClsAltaEcom.ActualizarComprobante(pendiente, fac, Conn))
        Assert.False(ClsAltaEcom.ActualizarComprobante(enviada, fac, Conn))

        Assert.Equal("00000777", Operacion(pendiente.id).comprobante)
        Assert.Equal("FC002-00000777", Operacion(pendiente.id).descripcion)
        Assert.Equal("00000002", Operacion(enviada.id).comprobante)
    End Sub

    ''' <summary>
    ''' By default ENVIADA (dni 4) and MANUAL (dni 5) rows are hidden, and dni 1 falls outside the
    ''' default date range because its due date is five months out, leaving dnis 2, 3 and 6.
    ''' </summary>
    <Fact>
    Public Sub BuscarFiltraPorFechasJurisdiccionYEstadoPintaLasFilasYSumaLasMarcadas()
        Encolada(1, "1", cuota:=100D, estado:="PENDIENTE")
        Encolada(2, "2", cuota:=200D, estado:="ERROR")
        Encolada(3, "3", cuota:=300D, estado:="REBOTADA", jurisdiccion:="29")
        Encolada(4, "4", estado:="ENVIADA")
        Encolada(5, "5", estado:="MANUAL")
        Sql("UPDATE ecom_alta SET vencimiento=?p0 WHERE dni=1", ecom_alta.VencimientoEcom(Date.Today.AddMonths(5)))
        ' Inserted with no importe or cuotas, so it shows as a marked row but adds nothing to the
        ' totals.
        Sql("INSERT INTO ecom_alta (dni,tipo_doc,jurisdiccion,vencimiento,estado) VALUES (6,3,'21',?p0,'PENDIENTE')", ecom_alta.VencimientoEcom(Date.Today.AddMonths(1)))

        Using frm As New FrmEnvioMasivoEcom
            frm.Show()
            Dim dnis = Function() frm.dgvOperaciones.Rows.Cast(Of DataGridViewRow).Select(Function(r) CType(r.DataBoundItem, ecom_alta).dni).ToArray
            Assert.Equal({2, 3, 6}, dnis())
            ' ERROR rows are painted MistyRose and REBOTADA rows LightGoldenrodYellow.
            Assert.Equal(Color.MistyRose, frm.dgvOperaciones.Rows(0).DefaultCellStyle.BackColor)
            Assert.Equal(Color.LightGoldenrodYellow, frm.dgvOperaciones.Rows(1).DefaultCellStyle.BackColor)
            Assert.Equal("Seleccionadas: 3 de 3", frm.lblRegistros.Text)
            ' Totals cover the marked rows: cuotas 200 + 300 + 0 = 500, and operations 200×3 +
            ' 300×3 = 1500.
            Assert.Equal(String.Format("Total cuotas: {0:c}", 500D), frm.lblTotalCuota.Text)
            Assert.Equal(String.Format("Total operaciones: {0:c}", 1500D), frm.lblTotalGeneral.Text)

            ' The typed "029 - EDUCACION" must match the stored "29", so the filter compares the
            ' code without its name or leading zeros.
            frm.txtJurisdiccion.Text = "029 - EDUCACION"
            frm.btnBuscar.PerformClick()
            Assert.Equal({3}, dnis())

            frm.txtJurisdiccion.Text = ""
            ' Solo errores keeps only the ERROR and REBOTADA rows.
            frm.chkSoloErrores.Checked = True
            frm.btnBuscar.PerformClick()
            Assert.Equal({2, 3}, dnis())

            frm.chkSoloErrores.Checked = False
            ' Todas adds the ENVIADA (Honeydew) and MANUAL (Gainsboro) rows, but only the three
            ' that can still be sent are marked, hence "3 de 5".
            frm.chkTodas.Checked = True
            frm.btnBuscar.PerformClick()
            Assert.Equal({2, 3, 4, 5, 6}, dnis())
            Assert.Equal(Color.Honeydew, frm.dgvOperaciones.Rows(2).DefaultCellStyle.BackColor)
            Assert.Equal(Color.Gainsboro, frm.dgvOperaciones.Rows(3).DefaultCellStyle.BackColor)
            Assert.Equal("Seleccionadas: 3 de 5", frm.lblRegistros.Text)

            ' Moving the upper bound six months ahead brings in dni 1, giving all six rows.
            frm.dtpHasta.Value = Date.Today.AddMonths(6)
            frm.btnBuscar.PerformClick()
            Assert.Equal(6, frm.dgvOperaciones.Rows.Count)
        End Using
    End Sub

    ''' <summary>
    ''' Candidates are chosen by due date within the range, annulled ones included: the two January
    ''' invoices count and the February one does not; the annulled one is summarised by motive, and
    ''' only one row is enqueued.
    ''' </summary>
    <Fact>
    Public Sub RecuperarSinInformarEncolaLasDelRangoYResumeLosMotivos()
        ClsEcomConfig.SetUsaEcom(True)
        ClsEcomConfig.Guardar("", "", "", "", "", "1234")
        Dim ent = Asociado(20111222)
        Factura(ent, tipo:="VENTA", vencimiento:=New Date(2027, 1, 10))
        Factura(ent, tipo:="VENTA", vencimiento:=New Date(2027, 1, 20), anulado:=1)
        Factura(ent, tipo:="VENTA", vencimiento:=New Date(2027, 2, 10))

        Dim resumen = ClsAltaEcom.EncolarSinInformar(New Date(2027, 1, 1), New Date(2027, 1, 31))

        Assert.Contains("Facturas candidatas: 2", resumen)
        Assert.Contains("Encoladas: 1", resumen)
        Assert.Contains("1 x La factura esta anulada.", resumen)
        Assert.Equal(1L, CLng(Sql("SELECT COUNT(*) FROM ecom_alta WHERE estado='PENDIENTE'")))

        Using frm As New FrmEnvioMasivoEcom
            frm.Show()
            ' Desde later than Hasta: the menu must show the inverted-range message and enqueue
            ' nothing, so the count stays at 1.
            frm.dtpDesde.Value = New Date(2027, 2, 1)
            frm.dtpHasta.Value = New Date(2027, 1, 1)
            Using dlg As New Dialogos(Dialogos.Boton("OK"))
                frm.mnuSinInformar.PerformClick()
                Assert.Contains("El rango de fechas está invertido.", Assert.Single(dlg.Textos))
            End Using
        End Using
        Assert.Equal(1L, CLng(Sql("SELECT COUNT(*) FROM ecom_alta")))
    End Sub

    <Fact>
    Public Sub RevisarFacturaExplicaQuePasaConCadaFactura()
        ClsEcomConfig.SetUsaEcom(True)
        ClsEcomConfig.Guardar("", "", "", "", "", "1234")
        Dim ent = Asociado(20111222)
        Dim encolada = CargarFactura(Factura(ent, tipo:="VENTA", nro:="1-00000001"))
        ClsAltaEcom.EncolarVenta(encolada)
        Dim sinEncolar = Factura(ent, tipo:="VENTA", nro:="1-00000002")

        ' Diagnosticar only reports. It handles an unknown id, an already queued invoice and a
        ' valid one with its jurisdiction and verdict, and adds no rows.
        Assert.Contains("No existe la factura con id 999.", ClsAltaEcom.Diagnosticar(999))
        Assert.Contains("YA ESTA EN ecom_alta:", ClsAltaEcom.Diagnosticar(encolada.id))
        Dim diag = ClsAltaEcom.Diagnosticar(sinEncolar)
        Assert.Contains("jurisdiccion a informar      : 21", diag)
        Assert.Contains("VEREDICTO: se puede informar.", diag)
        Assert.Equal(1L, CLng(Sql("SELECT COUNT(*) FROM ecom_alta")))

        ' The id prompt is answered with "abc", which is not numeric, so the last message shown
        ' must ask for a numeric id.
        Using frm As New FrmEnvioMasivoEcom, dlg As New Dialogos(Dialogos.Escribir("abc"), Dialogos.Boton("OK"))
            frm.Show()
            frm.mnuRevisarFactura.PerformClick()
            Assert.Contains("Ingresá el id numérico de la factura.", dlg.Textos.Last)
        End Using
    End Sub

    <Fact>
    Public Sub CargadaAManoYVolverAPendiente()
        Dim op = Encolada(20111222, "1")
        Using frm As New FrmEnvioMasivoEcom
            frm.Show()
            ' Confirming with Yes marks the selected row MANUAL and writes a respuesta naming the
            ' session user.
            Using dlg As New Dialogos(Dialogos.Boton("Yes"))
                frm.mnuMarcarManual.PerformClick()
            End Using
            Assert.Equal("MANUAL", Operacion(op.id).estado)
            Assert.StartsWith("Cargada a mano en ECOM por ADMINISTRADOR", Operacion(op.id).respuesta)

            ' Una ENVIADA no vuelve a pendiente.
            Sql("UPDATE ecom_alta SET estado='ENVIADA'")
            ' Todas keeps the ENVIADA row in the grid; going back to pending is refused with a
            ' message and the state stays ENVIADA.
            frm.chkTodas.Checked = True
            frm.btnBuscar.PerformClick()
            Using dlg As New Dialogos(Dialogos.Boton("OK"))
                frm.mnuVolverPendiente.PerformClick()
                Assert.Contains("ya se envió a ECOM", Assert.Single(dlg.Textos))
            End Using
            Assert.Equal("ENVIADA", Operacion(op.id).estado)

            ' Una EN ARCHIVO vuelve y cierra su linea abierta del archivo SUME.
            Sql("UPDATE ecom_alta SET estado='EN ARCHIVO'")
            ' An EN ARCHIVO row with an open SUME file line: after confirming, the row returns to
            ' PENDIENTE and that line is closed as RECHAZADA, with the reason in its respuesta.
            Sql("INSERT INTO ecom_sume_linea (archivo,generado,ecom_alta_id,nro_servicio) VALUES ('SUME_1.csv',NOW(),?p0,1)", op.id)
            frm.btnBuscar.PerformClick()
            Using dlg As New Dialogos(Dialogos.Boton("Yes"))
                frm.mnuVolverPendiente.PerformClick()
            End Using
            Assert.Equal("PENDIENTE", Operacion(op.id).estado)
            Assert.Equal("RECHAZADA", CStr(Sql("SELECT resultado FROM ecom_sume_linea")))
            Assert.StartsWith("Vuelta a pendiente a mano por ADMINISTRADOR", CStr(Sql("SELECT respuesta FROM ecom_sume_linea")))
        End Using
    End Sub

    <Fact>
    Public Sub ExportarGrabaLaGrillaEnElArchivoElegido()
        Encolada(20111222, "00003285", cuota:=1000D)
        ' The save dialog is answered with a unique temporary path, and the file is deleted after
        ' reading; it must hold a header and one row, with fields separated by ";".
        Dim ruta = IO.Path.Combine(IO.Path.GetTempPath(), "export_" & Guid.NewGuid.ToString("N") & ".csv")
        Using frm As New FrmEnvioMasivoEcom, dlg As New Dialogos(Dialogos.Archivo(ruta))
            frm.Show()
            frm.mnuExportar.PerformClick()
        End Using
        Dim lineas = IO.File.ReadAllLines(ruta)
        IO.File.Delete(ruta)
        Assert.Equal(2, lineas.Length)
        Assert.Contains("Documento;Nombre y Apellido;Juris.;Comprobante", lineas(0))
        Assert.Contains("DNI 20111222;AGENTE 20111222;21;00003285;1234", lineas(1))
    End Sub

End Class
