' Loads a fixed-width text file of deductions into ArchivoEcom records, links each record to its
' client, and then turns the records into one accounting entry. ImportarArchivo fills
' lstArchivoEcom, and ProcesarDisco later reads it. ProcesarDisco applies each record's amount
' against the client's open balances in a configured priority order. Any leftover goes to
' GeneraSaldoFavor as a credit line, and a single debit line closes and balances the entry. Both
' loops update the progress bar and label and call Application.DoEvents so the form keeps
' responding.
Imports System.Windows.Forms
Imports modEntities

Class ClsProcesoEcom
    Inherits ClsMain
    Public Property lstLibroDiario As List(Of libro_diario)

    Private _lstArchivoEcom As List(Of ArchivoEcom)
    ''' <summary>
    ''' The getter creates an empty list on demand, so assigning Nothing resets it and the next read
    ''' starts from an empty list.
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
    ''' <summary>
    ''' Asks the user for a file, parses every non-empty line into lstArchivoEcom and resolves each
    ''' record's client; nothing happens if the dialog is cancelled.
    ''' </summary>
    Public Sub ImportarArchivo(ByVal Progress As ProgressBar, ByVal Lba As Label)
        Dim Dialog As New OpenFileDialog()
        Dialog.Title = "Archivo de descuento Ecom"
        Dialog.Filter = "Archivos soportados|*.txt;*.txt;"
        Dialog.FileName = ""
        If Dialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Using sr As New IO.StreamReader(Dialog.FileName, System.Text.Encoding.Default)
                Dim Linea As String = ""
                ' The whole text is read separately only to size the progress bar. Progress then
                ' advances by each line's length, which leaves out line breaks, so the bar is set
                ' to full at the end.
                Dim Texto = My.Computer.FileSystem.ReadAllText(Dialog.FileName)
                Progress.Minimum = 0
                Progress.Value = 0
                Progress.Maximum = Texto.Length
                ' Goes through the property setter, so the getter then supplies a new empty list
                ' and any previous import is discarded.
                lstArchivoEcom = Nothing
                ' Linea starts as an empty string, so the loop enters once, skips parsing and
                ' reads the first line at the bottom; ReadLine returns Nothing at end of file,
                ' which ends the loop.
                Do While Linea IsNot Nothing
                    Dim v_ArchivoEcom As New ArchivoEcom
                    If Linea.Length > 0 Then
                        ' Fixed-width layout: every non-empty line needs at least 85 characters,
                        ' since the last field is read at offset 84. Substrings are converted
                        ' implicitly to the Integer and Decimal properties.
                        v_ArchivoEcom.jurisdiccion = Linea.Substring(0, 2)
                        v_ArchivoEcom.clave_pres = Linea.Substring(2, 15)
                        v_ArchivoEcom.nombre = Linea.Substring(17, 23)
                        v_ArchivoEcom.tipo_doc = Linea.Substring(40, 1)
                        v_ArchivoEcom.documento = Linea.Substring(41, 8)
                        v_ArchivoEcom.cuota_soc = Linea.Substring(49, 8)
                        ' Amounts carry two implied decimals, e.g. "00001250" becomes 1250 and
                        ' then 12.50.
                        v_ArchivoEcom.cuota_soc = v_ArchivoEcom.cuota_soc / 100
                        v_ArchivoEcom.signo = Linea.Substring(57, 1)
                        v_ArchivoEcom.importe_servicio = Linea.Substring(58, 12)
                        v_ArchivoEcom.importe_servicio = v_ArchivoEcom.importe_servicio / 100
                        v_ArchivoEcom.asociacion = Linea.Substring(70, 3)
                        v_ArchivoEcom.relleno = Linea.Substring(73, 11)
                        v_ArchivoEcom.situ_revis = Linea.Substring(84, 1)
                        lstArchivoEcom.Add(v_ArchivoEcom)
                        Progress.Value += Linea.Length
                        Lba.Text = Math.Round((Progress.Value * 100) / Progress.Maximum, 2) & "%"
                        Application.DoEvents()
                    End If
                    Linea = sr.ReadLine
                Loop
            End Using

            Dim lstCliente = New List(Of cliente)
            ' One query fetches the clients for all distinct document numbers instead of one query
            ' per record.
            lstCliente = cliente.FillListByClienteDnis(lstArchivoEcom.Select(Function(ae) CUInt(ae.documento)).Distinct.ToList, getConn)
            For Each arch In lstArchivoEcom
                ' Records with no matching client get an empty cliente, which also stops the
                ' Asociado getter from querying again by DNI.
                Dim Ent = lstCliente.Find(Function(x) x.nro_documento = arch.documento)
                If Ent Is Nothing Then
                    arch.Asociado = New cliente
                Else
                    arch.Asociado = Ent
                End If
            Next
            Progress.Value = Progress.Maximum
            Lba.Text = 100 & "%"
        End If
        Dialog = Nothing
    End Sub
    ''' <summary>
    ''' Posts one accounting entry for the loaded records, with Vencimiento as the operation date,
    ''' using the connection and transaction from getConn and gettrn.
    ''' </summary>
    Public Sub ProcesarDisco(ByVal Vencimiento As Date, ByVal Progress As ProgressBar, ByVal Lba As Label)
        ' Priority order of current-account ids; balances are later sorted by their position in
        ' this array.
        Dim strOrden() = parametro.GetValor("ORDEN_PRIORIDAD_COBRO", "11410004,11410002,11410005,11410003,11410001", "Se espesifica el orden al momento del cobro de la cuenta corriente").Split(",")
        Dim szMadre = CInt(parametro.GetValor("MADRE_CTAS_CTES", "11410000", "Cuenta madre de las cuentas corrientes"))
        Dim strCtaCtes = ""
        ' Builds a comma-separated list of every account whose parent is the configured mother
        ' account, e.g. ids 1 and 2 give "1,2", used to filter the balance query.
        For Each cta As cuenta In ClsEnumerados.Instancia.Cuentas.Where(Function(cu) cu.madre_id = szMadre).ToList
            strCtaCtes &= cta.id & ","
        Next
        ' Drops the trailing comma left by the loop.
        strCtaCtes = strCtaCtes.Remove(strCtaCtes.Length - 1)
        ' The process row is inserted first so that its id can be stamped on every journal line.
        Dim Proceso As New proceso("DESCUENTO ECOM")
        Proceso.fecha_operacion = Vencimiento
        Proceso.Insert(getConn, gettrn)

        Dim lstDiario As New List(Of libro_diario)

        Progress.Minimum = 0
        Progress.Value = 0
        Progress.Maximum = lstArchivoEcom.Count
        For Each ae In lstArchivoEcom
            ' Amount to distribute for this record: the service amount plus the membership fee.
            Dim szImporte As Decimal = ae.importe_servicio + ae.cuota_soc
            Dim lstSaldosClientes = New List(Of libro_diario)
            lstSaldosClientes = libro_diario.FillSaldosClienteAlFechaCuentas(ae.Asociado, Vencimiento, strCtaCtes, "l.vencimiento")
            If lstSaldosClientes.Count > 0 Then
                ' Balances are paid in the configured order; an account id missing from the list
                ' gets index -1 from Array.IndexOf and so comes first.
                For Each lqu In lstSaldosClientes.OrderBy(Function(l) Array.IndexOf(strOrden, l.cuenta_id.ToString())).ToList
                    If szImporte > 0 Then
                        Dim Diario As New libro_diario With {
                            .proceso_id = Proceso.id,
                            .cuenta_id = lqu.cuenta_id,
                            .debe = 0}
                        ' Each balance is credited in full while money remains, otherwise only the
                        ' remainder. Example: 100 against balances of 60 and 70 gives credits of
                        ' 60 and 40, leaving 0.
                        If szImporte >= lqu.v_Importe Then
                            Diario.haber = lqu.v_Importe
                            szImporte -= lqu.v_Importe
                        Else
                            Diario.haber = szImporte
                            szImporte -= szImporte
                        End If
                        Diario.entidad_id = lqu.entidad_id
                        Diario.vencimiento = lqu.vencimiento
                        Diario.comprobante = lqu.comprobante
                        Diario.cuota = lqu.cuota
                        Diario.cuotas = lqu.cuotas
                        Diario.moneda_id = lqu.moneda_id
                        Diario.sucursal_id = lqu.sucursal_id
                        Diario.conciliado = lqu.conciliado
                        lstDiario.Add(Diario)
                    End If
                Next
                ' Money left after all balances are covered is credited to the client.
                If szImporte > 0 Then
                    GeneraSaldoFavor(lstDiario, Proceso, ae.Asociado.Entidad, szImporte, Vencimiento)
                End If
            Else    'Si el cliente no tiene saldos a favor o debe se crea un depósito a su favor, para cargar en contabilidad 
                GeneraSaldoFavor(lstDiario, Proceso, ae.Asociado.Entidad, szImporte, Vencimiento)
            End If
            Progress.Value += 1
            Lba.Text = Math.Round((Progress.Value * 100) / Progress.Maximum, 2) & "%"
            Application.DoEvents()
        Next
        Dim cta_descuento_ecom As Integer = CInt(parametro.GetValor("CUENTA_DESCUENTO_ECOM", "11430201", "Cuenta contable para el proceso descuentos de haberes"))
        ' Sum of every credit line, including those from GeneraSaldoFavor, so the single debit
        ' below balances the entry.
        Dim szTotal = lstDiario.Sum(Function(l) l.haber)
        Dim Diario2 As New libro_diario With {
            .proceso_id = Proceso.id,
            .cuenta_id = cta_descuento_ecom,
            .debe = szTotal,
            .haber = 0,
            .entidad_id = ClsVariablesSesion.Instancia.Sucursal.entidad_id,
            .vencimiento = Vencimiento,
            .moneda_id = ClsEnumerados.Instancia.lst_Moneda.First.id,
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id,
            .conciliado = True}
        lstDiario.Add(Diario2)
        ' All lines are posted together within the same transaction as the process insert.
        libro_diario.AsientoContable(lstDiario, getConn, gettrn)
    End Sub

    ''' <summary>
    ''' Appends a credit for Importe to the shared list, on the account of the first payment form
    ''' whose type contains "CTA CTE".
    ''' </summary>
    Private Sub GeneraSaldoFavor(ByVal lstDiario As List(Of libro_diario), ByVal Proc As proceso, ByVal Entidad As entidad, ByVal Importe As Decimal, ByVal Vencimiento As Date)
        Dim Diario As New libro_diario With {.proceso_id = Proc.id}
        With Diario
            .cuenta_id = ClsEnumerados.Instancia.Formas_Pago.Where(Function(fp) fp.tipo.Contains("CTA CTE")).First.cuenta_id
            .debe = 0
            .haber = Importe
            .entidad_id = Entidad.id
            .vencimiento = Vencimiento
            .moneda_id = ClsEnumerados.Instancia.lst_Moneda.First.id
            .sucursal_id = ClsVariablesSesion.Instancia.Sucursal.id
            .conciliado = True
        End With
        lstDiario.Add(Diario)
    End Sub

End Class

''' <summary>
''' One parsed line of the import file, plus the client it belongs to.
''' </summary>
Class ArchivoEcom

    Public Sub New()

    End Sub

    Public Property jurisdiccion As Integer = 0
    Public Property clave_pres As String = ""
    Public Property nombre As String = ""
    Public Property tipo_doc As Integer = 0
    Public Property documento As Integer = 0
    Public Property cuota_soc As Decimal = 0
    Public Property signo As Integer = 0
    Public Property importe_servicio As Decimal = 0
    Public Property asociacion As Integer = 0
    Public Property relleno As String = ""
    Public Property situ_revis As String = ""

    Private _Asociado As cliente
    ''' <summary>
    ''' Loads the client by document number on first read if none was assigned; ImportarArchivo
    ''' normally assigns one beforehand.
    ''' </summary>
    Public Property Asociado As cliente
        Get
            If _Asociado Is Nothing Then
                _Asociado = New cliente
                _Asociado.FillListByDni(documento, ClsVariablesSesion.Instancia.getConn)
            End If
            Return _Asociado
        End Get
        Set(value As cliente)
            _Asociado = value
        End Set
    End Property
    ''' <summary>
    ''' Reading this can trigger the DNI lookup in Asociado when no client was assigned.
    ''' </summary>
    Public ReadOnly Property vAsociado As String
        Get
            Return Asociado.AyN
        End Get
    End Property

End Class
