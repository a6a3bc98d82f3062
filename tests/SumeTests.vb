Imports System.IO

''' <summary>Los archivos SUME: generarlos, importar su respuesta y confirmar los que no la tienen.</summary>
Public Class SumeTests
    Inherits Base

    ''' <summary>
    ''' Each test instance gets its own temporary file name from a new Guid.
    ''' </summary>
    Private ReadOnly _Ruta As String = Path.Combine(Path.GetTempPath(), "SUME_" & Guid.NewGuid.ToString("N") & ".csv")

    Private Function Linea(nro As Integer) As String
        ' Returns the resultado stored in ecom_sume_linea for one nro_servicio.
        Return CStr(Sql("SELECT resultado FROM ecom_sume_linea WHERE nro_servicio=?p0", nro))
    End Function

    ''' <summary>Tres operaciones enviables que van al archivo (nros 1 a 3) y una respuesta escrita por ECOM.</summary>
    Private Function GenerarTres() As List(Of ecom_alta)
        ' The second value, "92", is the SUME entity identifier that opens every generated line.
        ClsEcomConfig.Guardar("", "92", "", "", "", "")
        ' Each associate gets the CUIL 20201112223 and comprobante "1"; the file numbers them 1 to
        ' 3 in list order, which the response files below match by nro_servicio.
        Dim ops = {20111222, 27333444, 5666777}.Select(Function(d) Encolada(d, "1", entidadId:=Asociado(d, cuil:="20201112223"))).ToList
        ClsSumeArchivo.Generar(ops, _Ruta)
        Return ops
    End Function

    <Fact>
    Public Sub GenerarDesdeLaColaEscribeElArchivoYDejaLasOperacionesEnArchivo()
        ClsEcomConfig.Guardar("", "92", "", "", "", "")
        Dim op = Encolada(20111222, "00003285", entidadId:=Asociado(20111222, cuil:="20-20111222-3"))
        ' The save dialog gets the path and Yes confirms; the last recorded text is the summary.
        Using frm As New FrmEnvioMasivoEcom, dlg As New Dialogos(Dialogos.Archivo(_Ruta), Dialogos.Boton("Yes"))
            frm.Show()
            frm.mnuSumeGenerar.PerformClick()
            Assert.Contains("Operaciones: 1  (Nro. de servicio 1 a 1)", dlg.Textos.Last)
        End Using
        ' The CUIL loaded with dashes is written as eleven bare digits, after the header and on
        ' the only line.
        Assert.Equal({ClsSumeArchivo.ENCABEZADO, "92,1,1,20201112223,21,3000.00,,3,,FC001-1"}, File.ReadAllLines(_Ruta))
        Assert.Equal("EN ARCHIVO", Operacion(op.id).estado)
        File.Delete(_Ruta)
    End Sub

    <Fact>
    Public Sub GenerarCalculaElCuilExcluyeLoQueNoPuedeIrYSigueLaNumeracion()
        ClsEcomConfig.Guardar("", "92", "", "", "", "")
        ' A line numbered 120 from an earlier file makes the numbering continue at 121.
        Sql("INSERT INTO ecom_sume_linea (archivo,generado,ecom_alta_id,nro_servicio,resultado) VALUES ('ANTERIOR.csv',NOW(),0,120,'ACEPTADA')")
        ' Seven operations: two that can go, four excluded for a different reason each, and one
        ' already ENVIADA that is skipped without being listed as excluded.
        Dim conCuil = Encolada(20111222, "1", entidadId:=Asociado(20111222, cuil:="20201112223"), descripcion:="OC001-1-55")
        Dim calculado = Encolada(27333444, "2", entidadId:=Asociado(27333444, sexo:="Femenino", cuil:="20273334440"))
        Dim sinSexo = Encolada(10000005, "3", entidadId:=Asociado(10000005, sexo:=""))
        Dim sinJurisdiccion = Encolada(20111222, "4", jurisdiccion:="", entidadId:=Asociado(20111222))
        Dim enCero = Encolada(20111222, "5", cuota:=0D, entidadId:=Asociado(20111222))
        Dim muchasCuotas = Encolada(20111222, "6", cuotas:=1000, entidadId:=Asociado(20111222))
        Dim enviada = Encolada(20111222, "7", estado:="ENVIADA", entidadId:=Asociado(20111222))

        Dim R = ClsSumeArchivo.Generar({conCuil, calculado, sinSexo, sinJurisdiccion, enCero, muchasCuotas, enviada}.ToList, _Ruta)

        Assert.Equal(2, R.Generadas)
        Assert.Equal(121L, R.NroDesde)
        Assert.Equal(1, R.CuilCalculados)
        Assert.Equal({"Sin CUIL: no esta cargado y no se puede calcular (falta el sexo del asociado).", "Jurisdiccion invalida ('').",
                      "Importe en cero.", "Cantidad de cuotas invalida (1000)."}, R.Excluidas.Keys.ToArray)
        Dim bytes = File.ReadAllBytes(_Ruta)
        ' A first byte other than 0xEF means the UTF-8 file has no byte order mark.
        Assert.NotEqual(&HEF, CInt(bytes(0)))
        ' Lines end in CRLF; conCuil keeps its own CUIL and its descripcion OC001-1-55, while the
        ' female associate gets the computed CUIL 27273334446 instead of the one loaded.
        Assert.Equal(ClsSumeArchivo.ENCABEZADO & vbCrLf & "92,121,2,20201112223,21,3000.00,,3,,OC001-1-55" & vbCrLf &
                     "92,122,1,27273334446,21,3000.00,,3,,FC001-1" & vbCrLf, Text.Encoding.UTF8.GetString(bytes))
        ' The computed CUIL is noted in the operation's respuesta with the file name and nro 122.
        Assert.Equal("SUME " & Path.GetFileName(_Ruta) & " - Nro. servicio 122 (CUIL calculado 27273334446)", Operacion(calculado.id).respuesta)
        Assert.Equal({"EN ARCHIVO", "EN ARCHIVO", "PENDIENTE", "PENDIENTE", "PENDIENTE", "PENDIENTE", "ENVIADA"},
                     {conCuil, calculado, sinSexo, sinJurisdiccion, enCero, muchasCuotas, enviada}.Select(Function(o) Operacion(o.id).estado).ToArray)
        ' The earlier line plus the two generated ones.
        Assert.Equal(3L, CLng(Sql("SELECT COUNT(*) FROM ecom_sume_linea")))
        File.Delete(_Ruta)
    End Sub

    <Fact>
    Public Sub SinNadaQueMandarNoHayArchivoYSinEntidadSumeNoSeGenera()
        ClsEcomConfig.Guardar("", "92", "", "", "", "")
        ' With the only operation at zero amount nothing is generated and no file is created.
        Dim R = ClsSumeArchivo.Generar({Encolada(20111222, "1", cuota:=0D)}.ToList, _Ruta)
        Assert.Equal(0, R.Generadas)
        Assert.False(File.Exists(_Ruta))

        ClsEcomConfig.Guardar("", "", "", "", "", "")
        ' An empty entity identifier throws before any writing, naming both parameters.
        Dim ex = Assert.Throws(Of Exception)(Sub() ClsSumeArchivo.Generar({Encolada(20111222, "2")}.ToList, _Ruta))
        Assert.Equal("El identificador de la mutual en SUME ('') no es valido. Configure el parametro ECOM_SUME_ENTIDAD (o ECOM_ASOCIACION).", ex.Message)
    End Sub

    <Fact>
    Public Sub ImportarLaRespuestaDesdeLaColaYDarPorAceptadasLasQueNoMenciona()
        Dim ops = GenerarTres()
        Dim respuesta = _Ruta & ".resp.csv"
        File.WriteAllLines(respuesta, {"92,1,1,20201112223,21,3000.00,,3,,FC001-1,", "92,2,1,27273334446,21,3000.00,,3,,FC001-1,CUIL inexistente, revisar"})
        ' Answers in order: the file dialog, a plain close of the first summary, Yes to accept the
        ' unmentioned operation, OK for the closing message.
        Using frm As New FrmEnvioMasivoEcom, dlg As New Dialogos(Dialogos.Archivo(respuesta), Sub(f) f.Close(), Dialogos.Boton("Yes"), Dialogos.Boton("OK"))
            frm.Show()
            frm.mnuSumeImportar.PerformClick()
            Assert.Contains("Aceptadas (quedan ENVIADA): 1", dlg.Textos(1))
            Assert.Contains("La respuesta no menciona 1 operación/es", dlg.Textos(2))
            Assert.Contains("1 operación/es quedaron ENVIADA.", dlg.Textos(3))
        End Using
        Assert.Equal({"ENVIADA", "ERROR", "ENVIADA"}, ops.Select(Function(o) Operacion(o.id).estado).ToArray)
        Assert.Equal("SUME " & Path.GetFileName(_Ruta) & " nro 2: CUIL inexistente revisar", Operacion(ops(1).id).respuesta)
        File.Delete(respuesta)
        File.Delete(_Ruta)
    End Sub

    <Fact>
    Public Sub LaRespuestaSeCuentaUnaSolaVezYSeparaLoDesconocidoDeLoIlegible()
        Dim ops = GenerarTres()
        Dim respuesta = _Ruta & ".resp.csv"
        ' Nro 1 matches, 999 matches nothing, ABC is not a number and the trailing empty line is
        ' counted nowhere.
        File.WriteAllLines(respuesta, {"92,1,1,x,21,1,,1,,d,OK", "92,999,1,x,21,1,,1,,d,OK", "92,ABC,1,x,21,1,,1,,d,OK", ""})

        Dim R = ClsSumeArchivo.ImportarRespuesta(respuesta)
        Assert.Equal({1, 0, 0, 1, 1, 2}, {R.Aceptadas, R.Rechazadas, R.YaProcesadas, R.NoEncontradas, R.Ilegibles, R.SinRespuesta})
        ' Importing the same file again accepts nothing new: nro 1 counts as already processed and
        ' stays ENVIADA.
        R = ClsSumeArchivo.ImportarRespuesta(respuesta)
        Assert.Equal({0, 1, 2}, {R.Aceptadas, R.YaProcesadas, R.SinRespuesta})
        Assert.Equal("ENVIADA", Operacion(ops(0).id).estado)
        File.Delete(respuesta)
        File.Delete(_Ruta)
    End Sub

    <Fact>
    Public Sub UnaRespuestaConEncabezadoRotuladoSeLeePorElNombreDeLasColumnas()
        Dim ops = GenerarTres()
        Dim respuesta = _Ruta & ".resp.csv"
        ' Semicolon-separated with a labelled header in another column order; RECHAZADA and No
        ' aceptada count as rejections, Procesado as acceptance.
        File.WriteAllLines(respuesta, {"Observaciones;Estado;Nro. Servicio", "CUIL inexistente;RECHAZADA;1", ";Procesado;2", "Sin cupo;No aceptada;3"})

        Dim R = ClsSumeArchivo.ImportarRespuesta(respuesta)

        Assert.Equal({1, 2}, {R.Aceptadas, R.Rechazadas})
        Assert.Equal({"ERROR", "ENVIADA", "ERROR"}, ops.Select(Function(o) Operacion(o.id).estado).ToArray)
        Assert.EndsWith("nro 1: RECHAZADA - CUIL inexistente", Operacion(ops(0).id).respuesta)
        File.Delete(respuesta)
        File.Delete(_Ruta)
    End Sub

    <Fact>
    Public Sub ConfirmarUnArchivoSinRespuestaAceptaSusLineasAbiertas()
        Dim ops = GenerarTres()
        ' Closing the third operation's line leaves two open lines, which ArchivosSinResolver
        ' reports under the file's name.
        ClsSumeArchivo.CerrarLineaAbierta(ops(2).id, "Vuelta a pendiente")
        Assert.Equal(2, ClsSumeArchivo.ArchivosSinResolver()(Path.GetFileName(_Ruta)))

        ' The InputBox is answered with 1, Yes confirms and OK dismisses the result.
        Using frm As New FrmEnvioMasivoEcom, dlg As New Dialogos(Dialogos.Escribir("1"), Dialogos.Boton("Yes"), Dialogos.Boton("OK"))
            frm.Show()
            frm.mnuSumeConfirmar.PerformClick()
            Assert.Contains("2 operación/es quedaron ENVIADA.", dlg.Textos.Last)
        End Using
        ' The two open lines become ACEPTADA, and the line closed earlier reads RECHAZADA.
        Assert.Equal({"ACEPTADA", "ACEPTADA", "RECHAZADA"}, {Linea(1), Linea(2), Linea(3)})
        Assert.Empty(ClsSumeArchivo.ArchivosSinResolver())
        File.Delete(_Ruta)
    End Sub

    <Fact>
    Public Sub ElCuilSeValidaContraElDniYSuDigitoYSeCalculaConElPrefijoDelSexo()
        ' Dashes are accepted, and the eight middle digits must equal the DNI.
        Assert.True(ClsSumeArchivo.CuilValido("20-20111222-3", 20111222))
        Assert.False(ClsSumeArchivo.CuilValido("20201112224", 20111222))
        Assert.False(ClsSumeArchivo.CuilValido("20201112223", 20111223))
        ' The expected values follow the mod-11 CUIL check: weights 5,4,3,2,7,6,5,4,3,2 over
        ' 2020111222 sum to 52, remainder 8, so the digit is 11 - 8 = 3.
        Assert.Equal("20201112223", ClsSumeArchivo.CalcularCuil(20111222, "masculino"))
        Assert.Equal("27273334446", ClsSumeArchivo.CalcularCuil(27333444, "F"))
        ' For 20 10000005 the sum is 23, remainder 1, giving 10, so the prefix becomes 23; the new
        ' sum 35 leaves remainder 2 and the digit is 9.
        Assert.Equal("23100000059", ClsSumeArchivo.CalcularCuil(10000005, "M"))
        ' An unrecognised sex yields an empty CUIL.
        Assert.Equal("", ClsSumeArchivo.CalcularCuil(20111222, "X"))
    End Sub

End Class
