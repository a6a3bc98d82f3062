' Reads a fixed-width ECOM discount text file into ArchivoEcom records, links each record to a
' client by document number, and posts the discounted amounts to the journal. ImportarArchivo has
' to run first, because it fills lstArchivoEcom and Archivo, and ProcesarDisco reads both. For
' each record, ProcesarDisco first offsets the client's existing credit balances against open
' debts. It then applies the discounted amount to the remaining debts in the configured priority
' order and books any surplus as a credit. All entries hang off one inserted proceso, balanced by
' a single debit to the ECOM discount account, and the file is then registered against that
' proceso.
Imports modEntities
Imports System.IO
Imports System.Windows.Forms
Class ClsProcesoEcom
    Inherits ClsMain

    Public Property lstLibroDiario As List(Of libro_diario)

    Private _lstArchivoEcom As List(Of ArchivoEcom)
    ''' <summary>
    ''' The getter creates an empty list on demand, so assigning Nothing works as a reset: the next
    ''' read returns a new, empty list.
    ''' </summary>
    Public Property lstArchivoEcom As List(Of ArchivoEcom)
        Get
            If _lstArchivoEcom Is Nothing Then
                _lstArchivoEcom = New List(Of ArchivoEcom)
            End If
            Return _lstArchivoEcom
        End Get
        Set(value As List(Of ArchivoEcom))
            _lstArchivoEcom = value
        End Set
    End Property

    Private _Archivo As ClsArchivoProcesado
    ''' <summary>
    ''' Set by ImportarArchivo. ProcesarDisco registers file lines only when this is not Nothing.
    ''' </summary>
    Public Property Archivo As ClsArchivoProcesado
        Get
            Return _Archivo
        End Get
        Set(value As ClsArchivoProcesado)
            _Archivo = value
        End Set
    End Property

    Public Sub ImportarArchivo(ByVal Progress As ProgressBar, ByVal Lba As Label)
        ' Cleared first so that cancelling the dialog leaves no file from an earlier import.
        Archivo = Nothing


        Dim dlg As New OpenFileDialog
        dlg.Title = "Archivo de descuento Ecom"
        dlg.Filter = "Archivos soportados|*.txt;*.txt;"
        dlg.FileName = ""
        If dlg.ShowDialog() = DialogResult.OK Then

            Using sr As New StreamReader(dlg.FileName, System.Text.Encoding.Default)
                Dim texto As String
                Dim linea As String = ""
                ' The whole text is read only to get its length for the progress maximum. Progress
                ' then advances by each line's length without its line break, so it falls short of
                ' the maximum until the final assignment after the loop.
                texto = My.Computer.FileSystem.ReadAllText(dlg.FileName)

                Archivo = ClsArchivoProcesado.Leer("ECOM", "DESCUENTO", dlg.FileName)

                Progress.Minimum = 0
                Progress.Value = 0
                Progress.Maximum = texto.Length
                ' Through the lazy getter this drops the records of any previous import, and the
                ' loop then adds to a new list.
                lstArchivoEcom = Nothing

                ' linea starts as "" so the loop is entered; that first pass adds nothing, and the loop
                ' ends when ReadLine returns Nothing at end of file. Blank lines are skipped.
                Do While linea IsNot Nothing
                    Dim obj As New ArchivoEcom
                    If linea.Length > 0 Then
                        ' Fixed-width layout. A line must be at least 85 characters, since
                        ' situ_revis sits at index 84. A shorter line makes Substring throw, and
                        ' non-numeric text makes CInt or CDec throw, which aborts the import.
                        obj.jurisdiccion = CInt(linea.Substring(0, 2))
                        obj.clave_pres = linea.Substring(2, 15)
                        obj.nombre = linea.Substring(17, 23)
                        obj.tipo_doc = CInt(linea.Substring(40, 1))
                        obj.documento = CInt(linea.Substring(41, 8))
                        ' Amounts carry two implied decimals, so "00012345" becomes 12345 and then
                        ' 123.45.
                        obj.cuota_soc = CDec(linea.Substring(49, 8))
                        obj.cuota_soc = obj.cuota_soc / 100
                        obj.signo = CInt(linea.Substring(57, 1))
                        obj.importe_servicio = CDec(linea.Substring(58, 12))
                        obj.importe_servicio = obj.importe_servicio / 100
                        obj.asociacion = CInt(linea.Substring(70, 3))
                        obj.relleno = linea.Substring(73, 11)
                        obj.situ_revis = linea.Substring(84, 1)
                        lstArchivoEcom.Add(obj)
                        Progress.Value += linea.Length
                        ' Percentage of characters read so far, rounded to two decimals. DoEvents
                        ' lets the label repaint during the loop.
                        Lba.Text = Math.Round(((Progress.Value * 100) / Progress.Maximum), 2) & "%"
                        Application.DoEvents()
                    End If
                    linea = sr.ReadLine()
                Loop
            End Using


            ' One lookup for all distinct document numbers instead of one query per record.
            Dim lstCli = cliente.FillListByClienteDnis((From ae As ArchivoEcom In lstArchivoEcom
                                                   Select CUInt(ae.documento)).Distinct.ToList, getConn, True)
            ' Sorted by descending entidad_id, so when several clients share a document number,
            ' Find returns the one with the highest entidad_id.
            lstCli = (From x As cliente In lstCli
                      Order By x.entidad_id Descending
                     ).ToList()


            For Each obj As ArchivoEcom In lstArchivoEcom
                Dim mc As cliente = lstCli.Find(Function(x) x.nro_documento = obj.documento)

                If mc IsNot Nothing Then
                    obj.Asociado = mc
                Else
                    ' An empty client is assigned when there is no match, so the Asociado getter
                    ' will not run its own lookup later.
                    obj.Asociado = New cliente()
                End If
            Next obj
            Progress.Value = Progress.Maximum
            Lba.Text = "100%"
        End If
        dlg = Nothing
    End Sub

    Public Sub ProcesarDisco(ByVal Vencimiento As Date, ByVal Progress As ProgressBar, ByVal Lba As Label)

        ' Account ids in collection priority. An account missing from the list gets IndexOf -1 and
        ' sorts ahead of all listed ones.
        Dim OrdenPrioridadCobro As String() = parametro.GetValor("ORDEN_PRIORIDAD_COBRO", "11410004,11410002,11410005,11410003,11410001", "Se espesifica el orden al momento del cobro de la cuenta corriente").Split(",")
        Dim MadreCtaCte As Integer = CInt(parametro.GetValor("MADRE_CTAS_CTES", "11410000", "Cuenta madre de las cuentas corrientes"))

        ' Builds a comma-separated list of the child accounts of the current-account parent. At
        ' least one child is required, because with none the Remove call gets -1 and throws.
        Dim cta_str As String = ""
        For Each cu As cuenta In (From c As cuenta In ClsEnumerados.Instancia.Cuentas
                                  Where c.madre_id = MadreCtaCte).ToList
            cta_str &= cu.id & ","
        Next
        cta_str = cta_str.Remove(cta_str.Length - 1)

        Dim proceso As New proceso("DESCUENTO ECOM", "", Nothing, "")
        proceso.fecha_operacion = Vencimiento

        ' Inserted before any lines are built, because every line and the credit-application note
        ' need proceso.id.
        proceso.Insert(getConn, gettrn)

        Dim lstLibroDiario As New List(Of libro_diario)
        ' Created only when some credit is actually applied, so a run without applications inserts
        ' no second process.
        Dim procSaldoAFavor As proceso = Nothing
        Dim diarioSaldosAFavor As New List(Of libro_diario)

        Progress.Minimum = 0
        Progress.Value = 0
        Progress.Maximum = lstArchivoEcom.Count

        'Descuenta cuota social y rectificaciones de cta cte.
        For Each Adh As ArchivoEcom In lstArchivoEcom
            Dim Total As Decimal = Adh.importe_servicio + Adh.cuota_soc
            ' Balances per account as of Vencimiento. Positive values are debts and negative
            ' values are credits.
            Dim LstDiario As List(Of libro_diario) = libro_diario.FillSaldosClienteAlFechaCuentas(Adh.Asociado, Vencimiento, cta_str, "l.vencimiento")

            If LstDiario.Count > 0 Then
                Dim Debes As List(Of libro_diario) = (From l In LstDiario
                                                      Where l.v_Importe > 0
                                                      Order By Array.IndexOf(OrdenPrioridadCobro, CStr(l.cuenta_id))).ToList

                Dim Haberes As List(Of libro_diario) = (From l In LstDiario
                                                        Where l.v_Importe < 0).ToList

                ' Tracks the unpaid part of each debt while credits and then the discount consume
                ' it.
                Dim Adeudado As New Dictionary(Of libro_diario, Decimal)

                For Each Deb As libro_diario In Debes
                    Adeudado(Deb) = Deb.v_Importe
                Next

                ' Each credit is spread over the debts in priority order. For example, a credit of
                ' -100 against debts of 60 and 70 yields haber lines of 60 and 40, leaving 0 and
                ' 30 owed.
                For Each Hab As libro_diario In Haberes
                    Dim DisponibleDelDebe As Decimal = -Hab.v_Importe
                    For Each Deb As libro_diario In Debes
                        If DisponibleDelDebe > 0 Then
                            Dim AplicarEnDeb = Math.Min(Adeudado(Deb), DisponibleDelDebe)
                            If AplicarEnDeb > 0 Then
                                If procSaldoAFavor Is Nothing Then
                                    procSaldoAFavor = New proceso("APLICACION SALDO A FAVOR", "", Nothing, "")
                                    procSaldoAFavor.fecha_operacion = Vencimiento
                                    procSaldoAFavor.observacion = "Saldos a favor aplicados al procesar el DESCUENTO ECOM (proceso " & proceso.id & ")"
                                    procSaldoAFavor.Insert(getConn, gettrn)
                                End If
                                diarioSaldosAFavor.Add(LineaCtaCte(procSaldoAFavor, Deb, 0, AplicarEnDeb))
                                Adeudado(Deb) -= AplicarEnDeb
                                DisponibleDelDebe -= AplicarEnDeb
                            End If
                        Else
                            Exit For
                        End If
                    Next
                    ' The part of the credit actually used. In the example above this is 100 - 0 =
                    ' 100, so a debit of 100 on the credit's account cancels it. An unused credit
                    ' gives 0, so no line is added and procSaldoAFavor is never needed as Nothing
                    ' here.
                    Dim MovimientoRestante As Decimal = -Hab.v_Importe - DisponibleDelDebe
                    If MovimientoRestante > 0 Then diarioSaldosAFavor.Add(LineaCtaCte(procSaldoAFavor, Hab, MovimientoRestante, 0))
                Next
                ' The discount then pays what is still owed. With Total 50 and remaining debts of
                ' 0 and 30, one haber line of 30 is written and 20 is left over.
                For Each Deb As libro_diario In Debes
                    If Total > 0 Then
                        Dim AplicarEnDeb = Math.Min(Adeudado(Deb), Total)
                        If AplicarEnDeb > 0 Then
                            lstLibroDiario.Add(LineaCtaCte(proceso, Deb, 0, AplicarEnDeb))
                            Adeudado(Deb) -= AplicarEnDeb
                            Total -= AplicarEnDeb
                        End If
                    Else
                        Exit For
                    End If
                Next
                ' Whatever the discount did not consume becomes a credit for the client.
                If Total > 0 Then GeneraSaldoFavor(lstLibroDiario, proceso, Adh.Asociado.Entidad, Total, Vencimiento)
            Else
                ' With no balances at all, the whole discounted amount becomes a credit.
                GeneraSaldoFavor(lstLibroDiario, proceso, Adh.Asociado.Entidad, Total, Vencimiento)
            End If

            With Progress
                .Value += 1
                Lba.Text = Math.Round(((Progress.Value * 100) / Progress.Maximum), 2) & "%"
                Application.DoEvents()
            End With
        Next Adh
        'Agregando la cuenta de Descuento de Haberes
        Dim CtaDescuentoEcom As Integer = CInt(parametro.GetValor("CUENTA_DESCUENTO_ECOM", "11430201", "Cuenta contable para el proceso descuentos de haberes"))
        ' Every line in this list has debe 0, so debiting the sum of haber balances the entry.
        Dim Haber_total As Decimal = (From l In lstLibroDiario
                                Select l.haber).Sum
        Dim [lib] As New libro_diario
        [lib].proceso_id = proceso.id
        [lib].cuenta_id = CtaDescuentoEcom
        [lib].debe = Haber_total
        [lib].haber = 0
        [lib].entidad_id = ClsVariablesSesion.Instancia.Sucursal.entidad_id 'Empresa recaudadora 
        [lib].vencimiento = Vencimiento
        [lib].moneda_id = ClsEnumerados.Instancia.lst_Moneda.First.id
        [lib].sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
        [lib].conciliado = True
        lstLibroDiario.Add([lib])

        ' Two separate entries: the discount entry, and the credit application, which balances on
        ' its own because each applied amount is matched by a debit of the same amount on the
        ' credit.
        libro_diario.AsientoContable(lstLibroDiario, getConn, gettrn)
        If diarioSaldosAFavor.Count > 0 Then
            libro_diario.AsientoContable(diarioSaldosAFavor, getConn, gettrn)
        End If

        If Archivo IsNot Nothing Then
            For Each Ad In lstArchivoEcom
                ' One line per record, carrying the total discounted amount.
                Archivo.AgregarLinea(Ad.Asociado.id, True, Ad.importe_servicio + Ad.cuota_soc, "", Nothing)
            Next
            Archivo.Registrar(proceso.id, getConn, gettrn)
        End If
    End Sub

    ''' <summary>
    ''' Copies account, entity, due date, voucher and installment data so that the new line offsets
    ''' the same item as the source balance.
    ''' </summary>
    Private Function LineaCtaCte(ByVal Proc As proceso, ByVal d As libro_diario, ByVal Debe As Decimal, ByVal Haber As Decimal) As libro_diario
        Return New libro_diario With {
            .proceso_id = Proc.id,
            .cuenta_id = d.cuenta_id,
            .debe = Debe,
            .haber = Haber,
            .entidad_id = d.entidad_id,
            .vencimiento = d.vencimiento,
            .comprobante = d.comprobante,
            .cuota = d.cuota,
            .cuotas = d.cuotas,
            .moneda_id = d.moneda_id,
            .sucursal_id = d.sucursal_id,
            .conciliado = d.conciliado
        }
    End Function

    Private Sub GeneraSaldoFavor(ByVal lstDiario As List(Of libro_diario), ByVal Proc As proceso, ByVal Entidad As entidad, ByVal Importe As Decimal, ByVal Vencimiento As Date)
        Dim [lib] As New libro_diario
        With [lib]
            .proceso_id = Proc.id
            .cuenta_id = (From fp As forma_pago In ClsEnumerados.Instancia.Formas_Pago
                          Where fp.tipo.Contains("CTA CTE")).First.cuenta_id
            .debe = 0 'Total y no hay mas importe
            .haber = Importe
            .entidad_id = Entidad.id
            .vencimiento = Vencimiento
            .moneda_id = ClsEnumerados.Instancia.lst_Moneda.First.id
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .conciliado = True
        End With
        lstDiario.Add([lib])
    End Sub

End Class

''' <summary>
''' One record of the discount file, plus the client it belongs to.
''' </summary>
Class ArchivoEcom

    Public Property jurisdiccion As Integer = 0
    Public Property clave_pres As String = ""
    Public Property nombre As String = ""
    Public Property tipo_doc As Integer = 0
    Public Property documento As Integer = 0
    Public Property cuota_soc As Decimal = 0D
    Public Property signo As Integer = 0
    Public Property importe_servicio As Decimal = 0D
    Public Property asociacion As Integer = 0
    Public Property relleno As String = ""
    Public Property situ_revis As String = ""

    Private _Asociado As cliente
    Public Property Asociado As cliente
        Get
            ' Loads the client by document number only when none has been assigned. Records set up
            ' in ImportarArchivo already have one.
            If _Asociado Is Nothing Then
                _Asociado = New cliente
                _Asociado.FillListByDni(CUInt(documento), ClsVariablesSesion.Instancia.getConn)
            End If
            Return _Asociado
        End Get
        Set(value As cliente)
            _Asociado = value
        End Set
    End Property

    Public ReadOnly Property vAsociado() As String
        Get
            ' Reading this may trigger the client lookup through Asociado.
            Return Asociado.AyN
        End Get
    End Property

End Class
