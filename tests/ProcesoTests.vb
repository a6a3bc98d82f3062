Imports System.IO

''' <summary>El descuento de ECOM: importar el archivo del descuento y pasarlo a la contabilidad.</summary>
Public Class ProcesoTests
    Inherits Base

    ''' <summary>
    ''' Each test instance gets its own temporary file name from a new Guid, and each test deletes
    ''' the file at the end.
    ''' </summary>
    Private ReadOnly _Ruta As String = Path.Combine(Path.GetTempPath(), "DESC_" & Guid.NewGuid.ToString("N") & ".txt")

    ''' <summary>Una linea del archivo de descuento, de ancho fijo, con los importes en centavos.</summary>
    Private Shared Function Linea(dni As Integer, nombre As String, cuotaSocial As Decimal, servicio As Decimal) As String
        ' Amounts become cents before padding: 150.25 gives 00015025 and 1000 gives 000000100000;
        ' with a name of at most 23 characters each line is 85 characters long, since PadRight
        ' never cuts a longer name and would shift every later field.
        Return "21" & "123456789012345" & nombre.PadRight(23) & "3" & dni.ToString("00000000") & (cuotaSocial * 100).ToString("00000000") &
               "0" & (servicio * 100).ToString("000000000000") & "092" & Space(11) & "N"
    End Function

    Private Shared Sub Deuda(entidadId As Integer, cuenta As Integer, comprobante As String, debe As Decimal, haber As Decimal)
        ' The entry uses proceso_id 0 and a due date ten days back, so it never counts among the
        ' movements of processes 1 and 2 read later.
        Sql("INSERT INTO libro_diario (proceso_id,cuenta_id,debe,haber,entidad_id,vencimiento,comprobante,cuota,cuotas,moneda_id,sucursal_id) VALUES (0,?p0,?p1,?p2,?p3,?p4,?p5,1,1,1,1)",
            cuenta, debe, haber, entidadId, Date.Today.AddDays(-10), comprobante)
    End Sub

    Private Sub Importar(frm As FrmProcesoEcom)
        ' GOMEZ has both amounts, LOPEZ only services and PEREZ only cuota social; each test
        ' decides which of these DNIs exist as associates.
        File.WriteAllLines(_Ruta, {Linea(20111222, "GOMEZ JUAN", 500D, 1000D), Linea(27333444, "LOPEZ MARIA", 0D, 800D), Linea(5666777, "PEREZ ROBERTO", 150.25D, 0D)})
        ' The Dialogos must exist before the click so its timer is already running while the modal
        ' file dialog is open; it types the path and accepts.
        Using dlg As New Dialogos(Dialogos.Archivo(_Ruta))
            frm.Show()
            frm.btnSeleArchivo.PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub SeleccionarArchivoMuestraLosTotalesYMarcaLosSociosNoEncontrados()
        Asociado(20111222)
        Asociado(27333444, apellido:="LOPEZ")
        Using frm As New FrmProcesoEcom
            Importar(frm)
            ' Per column, cuota social is 500 + 0 + 150.25 = 650.25 and services 1000 + 800 + 0 =
            ' 1800, both formatted as currency in the current culture.
            Assert.Equal(3, frm.dgvDescEcom.Rows.Count)
            Assert.Equal(String.Format("Cuota Social: {0:c}", 650.25D), frm.lblTotalCuota.Text)
            Assert.Equal(String.Format("Total Servicios: {0:c}", 1800D), frm.lblTotalServicios.Text)
            Assert.Equal("Cantidad de Registros: 3", frm.lblRegistros.Text)
            ' Only 5666777 has no associate, so one is reported, its row turns red and saving
            ' stays disabled.
            Assert.Equal("No se encontraron 1 Asociados", frm.lblError.Text)
            Assert.Contains("PEREZ ROBERTO", frm.ToolTip1.GetToolTip(frm.lblError))
            Assert.Equal(Color.Red, frm.dgvDescEcom.Rows(2).DefaultCellStyle.BackColor)
            Assert.Equal("GOMEZ JUAN", frm.dgvDescEcom.Rows(0).Cells(0).Value)
            Assert.False(frm.btnAceptar.Enabled)

            Dim exportado = _Ruta & ".csv"
            Using dlg As New Dialogos(Dialogos.Archivo(exportado))
                frm.ExportarNoEncontradosToolStripMenuItem.PerformClick()
            End Using
            ' The first line is skipped; the data line gives the DNI, the padded name, the
            ' remaining fixed fields and the amounts back in pesos.
            Assert.Equal("5666777;" & "PEREZ ROBERTO".PadRight(23) & ";21;123456789012345;3;150.25;0", File.ReadAllLines(exportado)(1))
            File.Delete(exportado)

            ' Answering Yes removes the red row, which clears the error and enables saving.
            Using dlg As New Dialogos(Dialogos.Boton("Yes"))
                frm.QuitarSociosNoEncontradosToolStripMenuItem.PerformClick()
            End Using
            Assert.Equal(2, frm.dgvDescEcom.Rows.Count)
            Assert.Equal("El archivo se procesó con éxito.", frm.lblError.Text)
            Assert.True(frm.btnAceptar.Enabled)

            ' Otro archivo con socios no encontrados no se puede guardar.
            Importar(frm)
            Assert.False(frm.btnAceptar.Enabled)
        End Using
        File.Delete(_Ruta)
    End Sub

    <Fact>
    Public Sub GuardarAplicaSaldosAFavorCobraPorPrioridadYElAsientoBalancea()
        Dim gomez = Asociado(20111222)
        Dim lopez = Asociado(27333444, apellido:="LOPEZ")
        Dim perez = Asociado(5666777, apellido:="PEREZ")
        ' GOMEZ owes 500 on CS-1 and 1000 on P-1 and has 300 in his favour on REC-1.
        Deuda(gomez, 11410002, "CS-1", 500D, 0D)
        Deuda(gomez, 11410004, "P-1", 1000D, 0D)
        Deuda(gomez, 11410001, "REC-1", 0D, 300D)

        Using frm As New FrmProcesoEcom
            Importar(frm)
            ' Yes confirms the save and OK dismisses the closing message, which is the last text
            ' recorded.
            Using dlg As New Dialogos(Dialogos.Boton("Yes"), Dialogos.Boton("OK"))
                frm.btnAceptar.PerformClick()
                Assert.Contains("La operacion se registró con éxito.", dlg.Textos.Last)
            End Using
        End Using

        ' Reads at most nine movements of a process, one query per offset in id order, drops
        ' offsets past the last row and joins the rest with " | ".
        Dim movimientos = Function(proceso As Integer) String.Join(" | ", Enumerable.Range(0, 9).Select(Function(i) CStr(Sql(
            "SELECT CONCAT(cuenta_id,' ',entidad_id,' ',comprobante,' ',debe,' ',haber) FROM libro_diario WHERE proceso_id=?p0 ORDER BY id LIMIT 1 OFFSET " & i, proceso))).Where(Function(s) s IsNot Nothing))
        Assert.Equal("DESCUENTO ECOM", CStr(Sql("SELECT tipo FROM proceso WHERE id=1")))
        ' GOMEZ's 1500 pays 700 on P-1 (1000 less the 300 applied in process 2), 500 on CS-1 and
        ' leaves 300 on 11410001 with no comprobante; LOPEZ 800 and PEREZ 150.25 land there too,
        ' and one debe of 2450.25 on 11430201 balances them.
        Assert.Equal("11410004 " & gomez & " P-1 0.00 700.00 | 11410002 " & gomez & " CS-1 0.00 500.00 | 11410001 " & gomez & "  0.00 300.00 | " &
                     "11410001 " & lopez & "  0.00 800.00 | 11410001 " & perez & "  0.00 150.25 | 11430201 1  2450.25 0.00", movimientos(1))
        Assert.Equal("APLICACION SALDO A FAVOR", CStr(Sql("SELECT tipo FROM proceso WHERE id=2")))
        ' The 300 in GOMEZ's favour cancels REC-1 with a debe and pays P-1 with a haber.
        Assert.Equal("11410004 " & gomez & " P-1 0.00 300.00 | 11410001 " & gomez & " REC-1 300.00 0.00", movimientos(2))
        Assert.Equal(0D, CDec(Sql("SELECT SUM(debe)-SUM(haber) FROM libro_diario WHERE proceso_id=1")))
        ' All three file lines are kept against the file of process 1.
        Assert.Equal(3L, CLng(Sql("SELECT COUNT(*) FROM archivo_procesado_linea l JOIN archivo_procesado a ON a.id=l.archivo_procesado_id WHERE a.proceso_id=1")))
        File.Delete(_Ruta)
    End Sub

    <Fact>
    Public Sub SiGuardarFallaNoQuedaNadaGrabado()
        Asociado(20111222)
        Asociado(27333444)
        Asociado(5666777)
        ' The descuento account is set to a value that is not an account, so the save must fail.
        parametro.SetValor("CUENTA_DESCUENTO_ECOM", "SIN CUENTA", "", 0, ClsEnumerados.Acceso.Todos, "")
        Using frm As New FrmProcesoEcom
            Importar(frm)
            Using dlg As New Dialogos(Dialogos.Boton("Yes"), Dialogos.Boton("OK"))
                frm.btnAceptar.PerformClick()
                ' Two dialogs appear, the confirmation and the error answered with OK, and the
                ' form stays open.
                Assert.Equal(2, dlg.Textos.Count)
            End Using
            Assert.True(frm.Visible)
        End Using
        ' Neither a proceso nor any libro_diario row remains after the failed save.
        Assert.Equal(0L, CLng(Sql("SELECT COUNT(*) FROM proceso")))
        Assert.Equal(0L, CLng(Sql("SELECT COUNT(*) FROM libro_diario")))
        File.Delete(_Ruta)
    End Sub

End Class
