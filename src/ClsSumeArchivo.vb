Imports System.IO
Imports System.Text
Imports MySql.Data.MySqlClient
Imports modEntities

''' <summary>
''' Generacion y lectura de archivos SUME.
''' Solo BUSINESS: no accede a nada de la UI.
'''
''' Todo lo que este pendiente va al archivo. Lo que se excluye es lo que
''' tecnicamente no puede ir (datos incompletos).
'''
''' El archivo SUME queda como archivo REAL en disco: es el respaldo de lo enviado.
''' Cada linea enviada queda registrada en la tabla ecom_sume_linea.
'''
''' Formato: CSV separado por coma, UTF-8 sin BOM.
'''
''' "Respuesta SUME" = el archivo de resultado (nro de servicio + estado, por
''' fila) que devuelve SUME a partir del archivo que nosotros enviamos.
''' </summary>
Public Class ClsSumeArchivo

#Region "Estados del archivo SUME (para registrar_resultado)"
    Public Const RESULTADO_ACEPTADA As String = "ACEPTADA"
    Public Const RESULTADO_RECHAZADA As String = "RECHAZADA"
#End Region

    ''' <summary>Encabezado del archivo SUME (primera linea del archivo generado).</summary>
    Public Shared ReadOnly ENCABEZADO As String = "EntidadId,ServicioEntidadNro,ServicioTipo,AfiliadoCUIL,JurisdiccionId,Importe,TNA,CantCuotas,Gastos,Descripción"

    ''' <summary>Maximo de caracteres para "Descripción".</summary>
    Private Const LARGO_DESCRIPCION As Integer = 50

    ''' <summary>
    ''' Genera el archivo SUME con TODO lo enviable de la lista.
    '''
    ''' Se evalua todo lo enviable, se excluye lo que no puede ir
    ''' (datos incompletos) y se genera el archivo con el resto.
    ''' 
    ''' Si queda vacio (no hay nada para enviar) NO genera archivo.
    ''' </summary>
    Public Shared Function Generar(lst As List(Of ecom_alta), ruta As String) As ClsSumeGeneracion
        Dim R As New ClsSumeGeneracion
        R.Archivo = Path.GetFileName(ruta)

        ' El identificador de esta mutual en SUME (se configura una vez).
        Dim entidadSume = ClsEcomConfig.EntidadSume
        ' The mutual's id is limited to 4 characters, the same limit applied to the jurisdiction.
        If entidadSume = "" OrElse entidadSume.Length > 4 Then
            Throw New Exception("El identificador de la mutual en SUME ('" & entidadSume & "') no es valido. Configure el parametro ECOM_SUME_ENTIDAD (o ECOM_ASOCIACION).")
        End If
        ' Tipo de servicio SUME para adelantos de sueldo y para ordenes de compra (ambos configurables).
        Dim tipoServicio = ClsEcomConfig.TipoServicioSume
        Dim tipoServicioOrden = ClsEcomConfig.TipoServicioSumeOrden

        Dim cn = ClsVariablesSesion.Instancia.getConn

        ' Los datos de la persona afiliada (CUIL) viven en entidad, no en ecom_alta.
        Dim personas = CargarPersonas(lst.Where(Function(o) o.v_EsEnviable).Select(Function(o) o.entidad_id), cn)

        Dim lineas As New List(Of LineaSume)
        For Each Op In lst.Where(Function(o) o.v_EsEnviable)
            Dim motivo As String = ""
            Dim linea = ArmarLinea(Op, personas, entidadSume, tipoServicio, tipoServicioOrden, motivo)
            If linea Is Nothing Then
                R.Excluir(Op, motivo)
            Else
                lineas.Add(linea)
            End If
        Next

        If lineas.Count = 0 Then
            ' No hay nada para enviar: no se genera archivo.
            Return R
        End If

        Dim tran = cn.BeginTransaction()
        Dim escrito As Boolean = False
        Try
            ' SERIALIZAR las generaciones SUME.
            ' El numero de servicio (ServicioEntidadNro) es secuencial y no puede repetirse.
            ' Dos generaciones en paralelo compartirian ese rango y chocarian. Por eso se toma
            ' el candado (FOR UPDATE) ANTES de calcular el siguiente numero, y se mantiene
            ' hasta el COMMIT (incluido armar el archivo y marcarlo).
            Dim ultimoNro As Long
            Dim ahora As Date
            Using cmd As New MySqlCommand("SELECT COALESCE(MAX(nro_servicio),0) FROM ecom_sume_linea FOR UPDATE", cn, tran)
                ultimoNro = CLng(cmd.ExecuteScalar())
            End Using
            ' The server clock is used so every line in this file shares one generado value.
            Using cmd As New MySqlCommand("SELECT NOW()", cn, tran)
                ahora = CDate(cmd.ExecuteScalar())
            End Using

            ' RE-CHEQUEO bajo bloqueo: entre que se evaluaron los candidatos y se llego aca
            ' (sobre todo si espero el candado) otro usuario pudo haber enviado algo o ponerlo
            ' en otro archivo. Vuelvo a bloquear cada operacion y me quedo solo con las que siguen
            ' disponibles; el resto se excluye de este archivo.
            Dim siguenDisponibles = IdsEnviables(lineas.Select(Function(l) l.Operacion.id), cn, tran)
            ' ToList snapshots the lost lines so lineas can be modified inside the loop.
            For Each perdidaPorOtro In lineas.Where(Function(L) Not siguenDisponibles.Contains(L.Operacion.id)).ToList()
                R.Excluir(perdidaPorOtro.Operacion, "Ya no esta pendiente: se envio o se puso en otro archivo mientras tanto.")
                lineas.Remove(perdidaPorOtro)
            Next
            If lineas.Count = 0 Then
                ' Todo lo que habia se fue mientras tanto: no se genera.
                tran.Rollback()
                Return R
            End If

            Dim sb As New StringBuilder()
            sb.Append(ENCABEZADO).Append(vbCrLf)
            For Each ln In lineas
                ' Numbers continue without gaps from the locked maximum. For example, with MAX 120
                ' and three lines the numbers are 121, 122 and 123, and NroDesde/NroHasta report
                ' 121 and 123. An empty table gives 0, so the first number is 1.
                ultimoNro += 1
                ln.NroServicio = ultimoNro
                InsertarLinea(ln, R.Archivo, ahora, cn, tran)
                ' Queda enviada a SUME: "EN ARCHIVO" hasta que se conozca su resultado.
                ln.Operacion.RegistrarResultado("EN ARCHIVO", "SUME " & R.Archivo & " - Nro. servicio " & ln.NroServicio & If(ln.CuilCalculado, " (CUIL calculado " & ln.Cuil & ")", ""), cn, tran)
                sb.Append(ln.ToCsv()).Append(vbCrLf)
            Next

            ' The file is written before the commit so that a write failure rolls back the numbers
            ' and records. If the commit fails afterwards, the catch deletes the file, so a file
            ' on disk always matches committed rows.
            File.WriteAllText(ruta, sb.ToString(), New UTF8Encoding(False))
            escrito = True

            tran.Commit()
        Catch ex As Exception
            ' Rollback can itself fail on a broken connection; it is swallowed so the original
            ' error is the one reported.
            Try
                tran.Rollback()
            Catch
            End Try
            If escrito Then
                Try
                    File.Delete(ruta)
                Catch
                End Try
            End If
            ' Only the message of the original error is kept.
            Throw New Exception("No se genero el archivo SUME: " & ex.Message)
        End Try

        R.Generadas = lineas.Count
        ' lineas cannot be empty here; both empty cases returned earlier.
        R.NroDesde = lineas.First().NroServicio
        R.NroHasta = lineas.Last().NroServicio
        R.Total = lineas.Sum(Function(l) l.Importe)
        R.CuilCalculados = lineas.Where(Function(l) l.CuilCalculado).Count()

        Return R
    End Function

    ''' <summary>
    ''' Arma la fila SUME de una operacion. Si no puede armarla (Nothing) deja el
    ''' motivo en motivo.
    '''
    ''' Solo se excluye lo que es imposible de enviar: datos faltantes o mal
    ''' cargados.
    ''' </summary>
    Private Shared Function ArmarLinea(Op As ecom_alta,
                                       personas As Dictionary(Of Integer, DatosPersona),
                                       entidadSume As String,
                                       tipoServicio As Integer,
                                       tipoOrden As Integer,
                                       ByRef motivo As String) As LineaSume

        Dim L As New LineaSume With {.Operacion = Op, .EntidadSume = entidadSume}
        Dim p As DatosPersona = Nothing
        personas.TryGetValue(Op.entidad_id, p)

        ' CUIL: si no esta cargado o no es valido, se calcula.
        Dim cuilCargado = SoloDigitos(If(p Is Nothing, "", p.Cuil))
        If CuilValido(cuilCargado, Op.dni) Then
            L.Cuil = cuilCargado
        Else
            L.Cuil = CalcularCuil(Op.dni, If(p Is Nothing, "", p.Sexo))
            L.CuilCalculado = True
            If L.Cuil = "" Then
                motivo = "Sin CUIL: no esta cargado y no se puede calcular (falta el sexo del asociado)."
                Return Nothing
            End If
        End If

        ' Jurisdiccion SUME.
        L.Jurisdiccion = ecom_alta.JurisdiccionEcom(Op.jurisdiccion)
        If L.Jurisdiccion = "" OrElse L.Jurisdiccion.Length > 4 Then
            motivo = "Jurisdiccion invalida ('" & Op.jurisdiccion & "')."
            Return Nothing
        End If

        ' Importe y si es cero.
        L.Importe = Math.Round(Op.v_ImporteTotal, 2)
        If L.Importe <= 0 Then
            motivo = "Importe en cero."
            Return Nothing
        End If

        ' Cuotas.
        L.Cuotas = Op.nro_cuotas
        If L.Cuotas < 1 OrElse L.Cuotas > 999 Then
            motivo = "Cantidad de cuotas invalida (" & Op.nro_cuotas & ")."
            Return Nothing
        End If

        ' Tipo de servicio SUME: orden de compra (descripcion "OC...") o adelanto de sueldo.
        Dim esOrden As Boolean = If(Op.descripcion, "").StartsWith("OC")
        L.TipoServicio = If(esOrden, tipoOrden, tipoServicio)
        L.Descripcion = LimpiarDescripcion(Op.descripcion)

        Return L
    End Function

    ''' <summary>Persiste la fila SUME generada: auditoria del envio y nro de servicio asignado.</summary>
    Private Shared Sub InsertarLinea(L As LineaSume, archivo As String, generado As Date, cn As MySqlConnection, tran As MySqlTransaction)
        Using cmd As New MySqlCommand()
            cmd.Connection = cn
            cmd.Transaction = tran
            cmd.CommandText = "INSERT INTO ecom_sume_linea (archivo,generado,ecom_alta_id,nro_servicio,entidad_ecom,tipo_servicio,cuil,cuil_calculado,jurisdiccion,importe,cuotas,descripcion,usuario_id)" & vbCrLf &
                " VALUES (?archivo,?generado,?ecom_alta_id,?nro_servicio,?entidad_ecom,?tipo_servicio,?cuil,?cuil_calculado,?jurisdiccion,?importe,?cuotas,?descripcion,?usuario_id)"
            cmd.Parameters.AddWithValue("?archivo", Truncar(archivo, 100))
            cmd.Parameters.AddWithValue("?generado", generado)
            cmd.Parameters.AddWithValue("?ecom_alta_id", L.Operacion.id)
            cmd.Parameters.AddWithValue("?nro_servicio", L.NroServicio)
            cmd.Parameters.AddWithValue("?entidad_ecom", L.EntidadSume)
            cmd.Parameters.AddWithValue("?tipo_servicio", L.TipoServicio)
            cmd.Parameters.AddWithValue("?cuil", L.Cuil)
            cmd.Parameters.AddWithValue("?cuil_calculado", If(L.CuilCalculado, 1, 0))
            cmd.Parameters.AddWithValue("?jurisdiccion", L.Jurisdiccion)
            cmd.Parameters.AddWithValue("?importe", L.Importe)
            cmd.Parameters.AddWithValue("?cuotas", L.Cuotas)
            cmd.Parameters.AddWithValue("?descripcion", L.Descripcion)
            cmd.Parameters.AddWithValue("?usuario_id", ClsVariablesSesion.Instancia.Usuario.id)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Que ids (de esta lista) siguen estando enviables justo ahora, tomando candado
    ''' de fila. Sirve para el RE-CHEQUEO bajo candado, que es lo que evita que dos
    ''' usuarios manden a SUME la misma fila.
    ''' 
    ''' Whitelist de estados (PENDIENTE / ERROR / REBOTADA).
    ''' </summary>
    Private Shared Function IdsEnviables(ids As IEnumerable(Of Integer), cn As MySqlConnection, tran As MySqlTransaction) As HashSet(Of Integer)
        Dim R As New HashSet(Of Integer)
        Dim lst As List(Of Integer) = ids.Distinct().ToList()
        ' Ids are queried in chunks of 500 to keep each IN list bounded.
        For i = 0 To lst.Count - 1 Step 500
            ' Only ids from an Integer list are concatenated, so the IN list holds only digits.
            ' The rows stay locked until commit or rollback.
            Dim sql = "SELECT id FROM ecom_alta WHERE id IN (" & String.Join(",", lst.Skip(i).Take(500)) & ") AND estado IN ('PENDIENTE','ERROR','REBOTADA') FOR UPDATE"
            Using cmd As New MySqlCommand(sql, cn, tran), dr = cmd.ExecuteReader()
                While dr.Read()
                    R.Add(CInt(dr(0)))
                End While
            End Using
        Next
        Return R
    End Function

    ''' <summary>Cuil y sexo de las personas (se guardan en entidad).</summary>
    Private Shared Function CargarPersonas(ids As IEnumerable(Of Integer), cn As MySqlConnection) As Dictionary(Of Integer, DatosPersona)
        Dim R As New Dictionary(Of Integer, DatosPersona)
        ' Ids of zero or less are not looked up. Those operations get no person, so the CUIL is
        ' calculated with an empty sex and they are excluded.
        Dim lst As List(Of Integer) = ids.Where(Function(id) id > 0).Distinct().ToList()
        For i = 0 To lst.Count - 1 Step 500
            Dim inList = String.Join(",", lst.Skip(i).Take(500))
            ' This read runs before the lock and outside the transaction; IdsEnviables re-checks
            ' availability later.
            Using cmd As New MySqlCommand("SELECT id, cuil, sexo FROM entidad WHERE id IN (" & inList & ")", cn), dr = cmd.ExecuteReader()
                While dr.Read()
                    R(CInt(dr("id"))) = New DatosPersona With {
                        .Cuil = If(dr("cuil") Is DBNull.Value, "", dr("cuil").ToString()),
                        .Sexo = If(dr("sexo") Is DBNull.Value, "", dr("sexo").ToString())}
                End While
            End Using
        Next
        Return R
    End Function

#Region "Lectura de la Respuesta SUME"

    ''' <summary>
    ''' Importa el archivo de Respuesta SUME (nro de servicio + estado por fila)
    ''' y registra cada resultado sobre la operacion del sistema.
    ''' 
    ''' Formato: sin rotulos, el nro de servicio es la columna 2 (indice 1) y el
    ''' motivo va desde la columna 11 (indice 10). Se acepta tambien el CSV con
    ''' encabezado rotulado (detecta las columnas por el nombre del encabezado).
    ''' 
    ''' Idempotente: reprocesar el mismo archivo no duplica resultados ni cuenta dos veces.
    ''' </summary>
    Public Shared Function ImportarRespuesta(ruta As String) As ClsSumeRespuesta
        Dim R As New ClsSumeRespuesta()

        Dim lineas = LeerLineas(ruta)
        If lineas.Count = 0 Then Throw New Exception("El archivo esta vacio.")

        ' The separator is taken from the first line only. Ties keep the order comma, semicolon,
        ' tab, so a line without separators yields a comma.
        Dim sep As Char = DetectarSeparador(lineas(0))
        Dim primera = Partir(lineas(0), sep)

        ' Columna del nro de servicio y columna del estado (-1 = no se pudo ubicar).
        Dim colServicio As Integer = -1
        Dim colEstado As Integer = -1

        ' Columna del texto del motivo (-1 = ninguna).
        Dim colMotivo As Integer = -1

        ' Si la segunda columna de la primera linea no es numerica, hay encabezado rotulado.
        Dim tieneEncabezado As Boolean = Not EsNumero(If(primera.Length > 1, primera(1), ""))

        If tieneEncabezado Then
            ' Caso rotulado: hay que reconocer las columnas por el nombre.
            For j = 0 To primera.Length - 1
                Dim col = Normalizar(primera(j))
                ' AndAlso binds tighter than OrElse, so this reads SERVICIOENTIDADNRO, or NRO with
                ' SERVICIO, or NUMERO with SERVICIO.
                If colServicio < 0 AndAlso (col.Contains("SERVICIOENTIDADNRO") OrElse col.Contains("NRO") AndAlso col.Contains("SERVICIO") OrElse col.Contains("NUMERO") AndAlso col.Contains("SERVICIO")) Then
                    ' Continue For stops one column from taking two roles; the service number is
                    ' tried first, then the state, then the message.
                    colServicio = j : Continue For
                End If
                If colEstado < 0 AndAlso (col.Contains("ESTADO") OrElse col.Contains("RESULTADO")) Then
                    colEstado = j : Continue For
                End If
                If colMotivo < 0 AndAlso (col.Contains("ERROR") OrElse col.Contains("OBSERV") OrElse col.Contains("MENSAJE") OrElse col.Contains("MOTIVO") OrElse col.Contains("DETALLE")) Then
                    colMotivo = j
                End If
            Next
            If colServicio < 0 Then
                Throw New Exception("No se reconoce la columna del Nro. de servicio en el encabezado:" & vbCrLf & lineas(0) & vbCrLf & vbCrLf & "Pasale el archivo a sistemas para adaptar la lectura.")
            End If
        Else
            ' Caso del archivo SUME estándar (sin rotulos): columnas fijas.
            colServicio = 1 : colMotivo = 10
        End If

        Dim cn = ClsVariablesSesion.Instancia.getConn

        For i = If(tieneEncabezado, 1, 0) To lineas.Count - 1
            If lineas(i).Trim() = "" Then Continue For
            Dim f = Partir(lineas(i), sep)
            Dim nro As Long
            ' SoloDigitos drops letters and signs, so "A-123" reads as 123. An empty field, more
            ' than 19 digits or a zero count as unreadable.
            If f.Length <= colServicio OrElse Not Long.TryParse(SoloDigitos(f(colServicio)), nro) OrElse nro = 0 Then
                R.Ilegibles += 1
                Continue For
            End If

            Dim estado As String = If(colEstado >= 0 AndAlso f.Length > colEstado, f(colEstado).Trim(), "")
            ' In the fixed layout the message runs from index 10 to the end of the row, joined
            ' with spaces, because commas inside the message split it into extra fields. With a
            ' labeled header only that single column is used.
            Dim mensaje As String = If(colMotivo >= 0 AndAlso f.Length > colMotivo, If(tieneEncabezado, f(colMotivo), String.Join(" ", f.Skip(colMotivo))).Trim(), "")
            Dim aceptada = EsAceptada(estado, mensaje)

            ' For example, state "RECHAZADA" with message "CUIL inexistente" gives "RECHAZADA -
            ' CUIL inexistente".
            Dim texto As String = (estado & If(estado <> "" AndAlso mensaje <> "", " - ", "") & mensaje).Trim()

            Select Case AplicarResultado(nro, aceptada, texto, cn, R)
                Case 1
                    If aceptada Then R.Aceptadas += 1 Else R.Rechazadas += 1
                Case 0 : R.YaProcesadas += 1
                Case -1 : R.NoEncontradas += 1
            End Select
        Next

        ' Lineas de los archivos tocados por esta respuesta que siguen sin resolver.
        ' Se confirman desde ConfirmarSinRespuesta.
        For Each arc In R.Archivos
            R.SinRespuesta += ContarSinResolver(arc, cn)
        Next
        Return R
    End Function

    ''' <summary>
    ''' Marca como aceptadas todas las lineas sin resolver del archivo indicado.
    ''' Idempotente: lo que ya se acepto/rechazo no se toca.
    ''' Devuelve la cantidad de lineas aceptadas.
    ''' </summary>
    Public Shared Function ConfirmarSinRespuesta(archivo As String) As Integer
        Dim cn = ClsVariablesSesion.Instancia.getConn
        Dim pendientes As New List(Of Long)
        ' Unresolved means resultado equal to the empty string, not NULL; every query here relies
        ' on that.
        Using cmd As New MySqlCommand("SELECT nro_servicio FROM ecom_sume_linea WHERE archivo=?archivo AND resultado='' ORDER BY nro_servicio", cn)
            cmd.Parameters.AddWithValue("?archivo", archivo)
            Using dr = cmd.ExecuteReader()
                While dr.Read()
                    pendientes.Add(CLng(dr(0)))
                End While
            End Using
        End Using
        Dim R As New ClsSumeRespuesta()
        Dim aceptadas As Integer = 0
        For Each nro In pendientes
            ' Each line commits in its own transaction. If the loop stops partway, earlier lines
            ' stay accepted, and a rerun skips them.
            If AplicarResultado(nro, True, "Aceptada (sin observaciones en la respuesta de ECOM)", cn, R) = 1 Then
                aceptadas += 1
            End If
        Next
        Return aceptadas
    End Function

    ''' <summary>
    ''' Cierra como rechazada la linea SUME aun sin resolver de una operacion,
    ''' para que no quede colgada. Procedimiento idempotente.
    ''' </summary>
    Public Shared Sub CerrarLineaAbierta(ecomAltaId As Integer, motivo As String)
        ' Only the line table is changed; the operation's own state is left as it is.
        Using cmd As New MySqlCommand("UPDATE ecom_sume_linea SET resultado=?resultado, respuesta=?respuesta, fecha_respuesta=NOW() WHERE ecom_alta_id=?id AND resultado=''", ClsVariablesSesion.Instancia.getConn)
            cmd.Parameters.AddWithValue("?resultado", RESULTADO_RECHAZADA)
            cmd.Parameters.AddWithValue("?respuesta", Truncar(motivo, 900))
            cmd.Parameters.AddWithValue("?id", ecomAltaId)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Archivos SUME generados que tienen lineas sin resolver, con la
    ''' cantidad de lineas sin resolver de cada uno.
    ''' </summary>
    Public Shared Function ArchivosSinResolver() As Dictionary(Of String, Integer)
        Dim R As New Dictionary(Of String, Integer)
        Using cmd As New MySqlCommand("SELECT archivo, COUNT(*) FROM ecom_sume_linea WHERE resultado='' GROUP BY archivo ORDER BY MIN(generado)", ClsVariablesSesion.Instancia.getConn),
              dr = cmd.ExecuteReader()
            While dr.Read()
                R(dr.GetString(0)) = CInt(dr(1))
            End While
        End Using
        Return R
    End Function


    ''' <summary>
    ''' Aplica el resultado de una linea SUME.
    ''' Devuelve: 1 = aplicada · 0 = ya estaba procesada · -1 = no existe en la app.
    ''' </summary>
    Private Shared Function AplicarResultado(nro As Long, aceptada As Boolean, texto As String, cn As MySqlConnection, R As ClsSumeRespuesta) As Integer
        Dim lineaId As Integer = 0, ecomAltaId As Integer = 0
        Dim yaResultado As String = ""
        Dim archivo As String = ""
        Using cmd As New MySqlCommand("SELECT id, ecom_alta_id, resultado, archivo FROM ecom_sume_linea WHERE nro_servicio=?nro", cn)
            cmd.Parameters.AddWithValue("?nro", nro)
            Using dr = cmd.ExecuteReader()
                If Not dr.Read() Then Return -1
                lineaId = CInt(dr(0)) : ecomAltaId = CInt(dr(1)) : yaResultado = dr.GetString(2) : archivo = dr.GetString(3)
            End Using
        End Using
        ' The file is recorded before the already-processed check, so re-importing the same
        ' response still reports its unresolved lines.
        If Not R.Archivos.Contains(archivo) Then R.Archivos.Add(archivo)

        ' A line with any result is never overwritten; this is what makes a re-import count it as
        ' already processed.
        If yaResultado <> "" Then Return 0

        texto = Truncar(texto, 900)

        Dim tran = cn.BeginTransaction()
        Try
            Using upd As New MySqlCommand("UPDATE ecom_sume_linea SET resultado=?resultado, respuesta=?respuesta, fecha_respuesta=NOW() WHERE id=?id AND resultado=''", cn, tran)
                upd.Parameters.AddWithValue("?resultado", If(aceptada, RESULTADO_ACEPTADA, RESULTADO_RECHAZADA))
                upd.Parameters.AddWithValue("?respuesta", texto)
                upd.Parameters.AddWithValue("?id", lineaId)
                ' Another import resolved the line since it was read: it counts as already processed.
                If upd.ExecuteNonQuery() = 0 Then
                    tran.Rollback()
                    Return 0
                End If
            End Using

            Dim op As New ecom_alta()
            op.FillByecom_alta(ecomAltaId, cn)
            ' La operacion solo se actualiza si sigue "EN ARCHIVO"; si cambio mientras tanto,
            ' se deja como esta.
            If op.id <> 0 AndAlso op.estado = "EN ARCHIVO" Then
                op.RegistrarResultado(If(aceptada, "ENVIADA", "ERROR"),
                                       "SUME " & archivo & " nro " & nro & ": " & If(texto = "", If(aceptada, "aceptada", "rechazada"), texto), cn, tran)
            End If
            tran.Commit()
        Catch
            ' The original exception is rethrown unchanged after the rollback.
            tran.Rollback()
            Throw
        End Try

        Return 1
    End Function

    ''' <summary>Lineas de un archivo SUME que siguen sin resolver.</summary>
    Private Shared Function ContarSinResolver(archivo As String, cn As MySqlConnection) As Integer
        Using cmd As New MySqlCommand("SELECT COUNT(*) FROM ecom_sume_linea WHERE archivo=?archivo AND resultado=''", cn)
            cmd.Parameters.AddWithValue("?archivo", archivo)
            Return CInt(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Interpreta el estado/mensaje que trae la Respuesta SUME para determinar si
    ''' la linea fue ACEPTADA o RECHAZADA.
    ''' </summary>
    Private Shared Function EsAceptada(estado As String, mensaje As String) As Boolean
        ' Si viene el estado, se toma en primera instancia.
        Dim e = Normalizar(estado)
        If e <> "" Then
            ' Rejection words are checked before acceptance words because Normalizar drops spaces,
            ' so "No aceptada" becomes "NOACEPTADA", which also contains "ACEPT"; reversing the
            ' loops would count it as accepted.
            For Each mal In {"RECHAZ", "ERROR", "INVALID", "NOPROCES", "FALL", "NOACEPT", "NOGRABA"}
                If e.Contains(mal) Then Return False
            Next
            For Each ok In {"OK", "ACEPT", "PROCESAD", "EXITO", "CORRECT", "GRABAD", "ALTA"}
                If e.Contains(ok) Then Return True
            Next
        End If

        ' Sin estado reconocible: basta con que no haya mensaje de error.
        Dim m = Normalizar(mensaje)
        ' A row with no state and an empty message counts as accepted.
        If m = "" Then Return True
        For Each ok In {"OK", "SINERROR", "PROCESADOCORRECTAMENTE", "EXITO"}
            If m = ok OrElse m.StartsWith(ok) Then Return True
        Next
        Return False
    End Function

#End Region

#Region "CUIL"
    ''' <summary>Valida un Cuil de 11 digitos: coherencia con el dni y digito verificador.</summary>
    Public Shared Function CuilValido(cuil As String, dni As Integer) As Boolean
        Dim d = SoloDigitos(cuil)
        If d.Length <> 11 OrElse dni <= 0 Then Return False
        ' Digits 3 to 10 must equal the dni padded to 8 digits: dni 1234567 must appear as
        ' 01234567.
        If d.Substring(2, 8) <> dni.ToString("00000000") Then Return False
        ' A check digit of 10 can never match a single digit, so such a CUIL only validates with
        ' its 23 prefix.
        Return DigitoVerificador(d.Substring(0, 10)) = CInt(d.Substring(10, 1))
    End Function

    ''' <summary>
    ''' Calcula el CUIL a partir del dni y el sexo (prefijo + dni + dv).
    ''' Devuelve "" si el dni no es valido o no se conoce el sexo.
    ''' Si el digito verificador da 10 se usa el prefijo 23.
    ''' </summary>
    Public Shared Function CalcularCuil(dni As Integer, sexo As String) As String
        ' The limit keeps the dni to 8 digits so the CUIL is 11 digits.
        If dni <= 0 OrElse dni > 99999999 Then Return ""
        ' Sexo: "Masculino"/"Femenino".
        Dim s = UCase(If(sexo, "").Trim())
        Dim esMasculino As Boolean
        ' Only the first letter is read, ignoring case.
        If s.StartsWith("M") Then
            esMasculino = True
        ElseIf s.StartsWith("F") Then
            esMasculino = False
        Else
            Return "" 'sin sexo conocido no se calcula
        End If

        Dim sDni = dni.ToString("00000000")
        Dim prefijo = If(esMasculino, "20", "27")
        Dim cuil = prefijo & sDni
        Dim dv = DigitoVerificador(cuil)
        If dv = 10 Then
            ' dv 10: se usa el prefijo 23.
            Return "23" & sDni & If(esMasculino, "9", "4")
        End If
        Return cuil & dv.ToString()
    End Function

    ''' <summary>Digito verificador del cuil (modulo 11) sobre los primeros 10 digitos.</summary>
    Private Shared Function DigitoVerificador(diez As String) As Integer
        Dim coef() As Integer = {5, 4, 3, 2, 7, 6, 5, 4, 3, 2}
        Dim sum = 0
        For i = 0 To 9
            sum += CInt(diez.Substring(i, 1)) * coef(i)
        Next
        ' Example for "2012345678": the weighted sum is 148, 148 mod 11 is 5, and 11 − 5 = 6,
        ' giving CUIL 20123456786. A remainder of 1 yields 10, which CalcularCuil handles.
        Dim m = 11 - (sum Mod 11)
        If m = 11 Then Return 0
        Return m
    End Function
#End Region

#Region "Utilidades"

    ''' <summary>El archivo SUME usa la coma como separador: no admite comas, punto y coma, comillas ni saltos en la descripcion.</summary>
    Public Shared Function LimpiarDescripcion(s As String) As String
        Dim d = If(s, "")
        ' The characters are replaced before truncating, and Truncar trims again, so the result
        ' has at most 50 characters without edge spaces.
        For Each c In {","c, ";"c, """"c, "'"c, ControlChars.Cr, ControlChars.Lf, ControlChars.Tab}
            d = d.Replace(c, " "c)
        Next
        Return Truncar(d, LARGO_DESCRIPCION)
    End Function

    Private Shared Function LeerLineas(ruta As String) As List(Of String)
        Dim bytes = File.ReadAllBytes(ruta)
        ' UTF-8 estricto: si el archivo no es UTF-8 valido (p.ej. ANSI/Latin-1), se lee como ANSI.
        Dim txt As String
        Try
            ' Passing True makes invalid bytes throw instead of being replaced, which is what
            ' triggers the code page 1252 fallback.
            txt = New UTF8Encoding(False, True).GetString(bytes)
        Catch ex As DecoderFallbackException
            txt = Encoding.GetEncoding(1252).GetString(bytes)
        End Try
        ' A UTF-8 BOM survives GetString, so it is removed here to keep it out of the first field.
        txt = txt.TrimStart(ChrW(&HFEFF))
        ' Line endings are unified to LF. A trailing newline leaves an empty last line, which the
        ' import loop skips.
        Return txt.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split({ControlChars.Lf}).ToList()
    End Function

    ''' <summary>El que se encuentre mas veces en la linea gana.</summary>
    Private Shared Function DetectarSeparador(linea As String) As Char
        Return {","c, ";"c, ControlChars.Tab}.OrderByDescending(Function(c) linea.Count(Function(x) x = c)).First()
    End Function

    Private Shared Function Partir(linea As String, sep As Char) As String()
        Return linea.Split(sep).Select(Function(x) x.Trim().Trim(""""c).Trim()).ToArray()
    End Function

    Private Shared Function Normalizar(s As String) As String
        Dim d = (If(s, "")).ToUpperInvariant().Normalize(NormalizationForm.FormD)
        ' Accents are split off and only ASCII letters and digits are kept: "Nro. Servicio"
        ' becomes "NROSERVICIO" and "Descripción" becomes "DESCRIPCION".
        Return New String(d.Where(Function(c) Char.IsLetterOrDigit(c) AndAlso AscW(c) < 128).ToArray())
    End Function

    Private Shared Function EsNumero(s As String) As Boolean
        Dim d = (If(s, "")).Trim()
        Return d <> "" AndAlso d.All(Function(c) Char.IsDigit(c))
    End Function

    Private Shared Function SoloDigitos(s As String) As String
        Dim d = If(s, "")
        Return New String(d.Where(Function(c) Char.IsDigit(c)).ToArray())
    End Function

    Private Shared Function Truncar(s As String, largo As Integer) As String
        s = If(s, "").Trim()
        Return If(s.Length <= largo, s, s.Substring(0, largo).Trim())
    End Function
#End Region

#Region "Tipos privados"
    Private Class DatosPersona
        Public Cuil As String = ""
        Public Sexo As String = ""
    End Class

    Private Class LineaSume
        Public Operacion As ecom_alta
        Public NroServicio As Long
        Public EntidadSume As String
        Public TipoServicio As Integer
        Public Cuil As String
        Public CuilCalculado As Boolean
        Public Jurisdiccion As String
        Public Importe As Decimal
        Public Cuotas As Integer
        Public Descripcion As String

        Public Function ToCsv() As String
            ' Column order must match ENCABEZADO. TNA and Gastos go out empty. Invariant culture
            ' forces a dot decimal, since a comma decimal would split the field: 1500.5 becomes
            ' "1500.50".
            Return String.Join(",", {
                EntidadSume, NroServicio.ToString(), TipoServicio.ToString(), Cuil, Jurisdiccion,
                Importe.ToString("0.00", Globalization.CultureInfo.InvariantCulture), "", Cuotas.ToString(), "", Descripcion
            })
        End Function
    End Class

#End Region

End Class
