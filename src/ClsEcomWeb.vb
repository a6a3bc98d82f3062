Imports HtmlAgilityPack
Imports modEntities

Partial Public Class ClsEcomWeb
    'Flujo de carga normal de una nueva operación:
    Public Const OPC_ALTA As String = "P008"
    'Flujo de baja de una operación existente:
    Public Const OPC_BAJA As String = "P009"
    'Flujo de consulta del estado de cuenta del agente:
    Public Const OPC_RESUMEN As String = "P010"
    'Flujo de consulta del cupo por períodos mensuales:
    Public Const OPC_CUPO As String = "P051"

    ''' <summary>
    ''' Flujo completo de alta de operación en ECOM. Devuelve True si se detectaron condiciones de carga exitosa.
    ''' </summary>
    Public Function AltaOperacion(Op As ecom_alta) As ClsEcomResultado
        Return EjecutarAlta(Op, True, Nothing)
    End Function

    ''' <summary>
    ''' Simula el flujo de alta sin confirmar la operación. Captura cada paso, el payload y la respuesta
    ''' para detectar diferencias entre lo que esperamos y lo que ECOM realmente exige.
    ''' Devuelve el resultado y los datos de la simulación.
    ''' </summary>
    Public Function SimularAlta(Op As ecom_alta) As ClsEcomSimulacion
        Dim Sim As New ClsEcomSimulacion()
        Dim Res = EjecutarAlta(Op, False, Sim)
        Sim.Exito = Res.Exito
        Sim.Mensaje = Res.Mensaje
        Return Sim
    End Function

    ''' <summary>
    ''' Núcleo del flujo de alta: BuscarAgente.asp, P008_01.asp, P008_02.asp y el grabado en P008_03.asp.
    ''' Si se pierde la sesión, se re-loguea y se vuelve a empezar una vez. Si grabar es False, se llega
    ''' hasta P008_03 sin enviarlo.
    ''' </summary>
    Private Function EjecutarAlta(Op As ecom_alta, grabar As Boolean, Sim As ClsEcomSimulacion) As ClsEcomResultado
        '"Documento N°" y "Documento jurisdicción" del agente
        Dim txtNDoc As String = Op.dni.ToString
        Dim txtnJuri As String = Op.jurisdiccion

        For intento As Integer = 0 To 1
            'Se asegura la sesión. Si el servicio está caído, lo detecta en el re-login.
            AsegurarLogin()
            If Sim IsNot Nothing Then Sim.Paso("Login", "OK contra " & _baseUrl)

            'BuscarAgente.asp con el documento del agente
            Dim dic = New Dictionary(Of String, String)
            dic("Param01") = txtNDoc
            dic("R1") = OPC_ALTA
            Dim sPage = Post(Ruta("BuscarAgente.asp"), dic)
            If EsPaginaLogin(sPage) Then
                If Reintentar(sPage) Then Continue For
                Return ResultadoCaido()
            End If

            'Tipo de documento del agente; si la página no lo trae, se usa el de la operación.
            Dim txtTDoc As String = GetInputValue(sPage, "Param02")
            If txtTDoc = "" Then txtTDoc = Op.tipo_doc.ToString
            Dim Asociacion As String = GetInputValue(sPage, "Param10")
            If Asociacion = "" Then Asociacion = Me._asociacion
            If Sim IsNot Nothing Then
                Sim.Paso("BuscarAgente", "Param02=" & txtTDoc & " Param10=" & Asociacion)
                Sim.HtmlAgente = ExtraerMensaje(sPage)
            End If

            'Vamos a P008_01 con el tipo de documento.
            dic = New Dictionary(Of String, String)
            dic("Param01") = txtNDoc
            dic("Param02") = txtTDoc
            dic("Param10") = Me._asociacion
            dic("cOpc") = OPC_ALTA
            Dim sP008_01 = Post(Ruta("P008_01.asp"), dic)
            If EsPaginaLogin(sP008_01) Then
                If Reintentar(sP008_01) Then Continue For
                Return ResultadoCaido()
            End If
            If Sim IsNot Nothing Then Sim.Paso("P008_01", "OK")

            'Voy a P008_02 con la jurisdicción
            dic = New Dictionary(Of String, String)
            dic("Param01") = txtNDoc
            dic("Param02") = txtTDoc
            dic("Param03") = txtnJuri
            dic("Param04") = Me._asociacion
            dic("Param10") = Asociacion
            Dim sP008_02 = Post(Ruta("P008_02.asp"), dic)
            If EsPaginaLogin(sP008_02) Then
                If Reintentar(sP008_02) Then Continue For
                Return ResultadoCaido()
            End If
            If Sim IsNot Nothing Then Sim.Paso("P008_02", "OK")

            'Datos de la operación para P008_03
            dic = New Dictionary(Of String, String)
            dic("txtNDoc") = txtNDoc
            dic("txtnJuri") = txtnJuri
            dic("txtTDoc") = txtTDoc
            dic("txtnAso") = Me._asociacion
            dic("txtConceptos") = Op.concepto
            dic("txtProveedor") = Op.proveedor
            dic("txtComprobante") = Op.comprobante
            Dim vto = ecom_alta.VencimientoEcom(Op.vencimiento)
            dic("txtDia") = vto.Day.ToString
            dic("txtMes") = vto.Month.ToString
            dic("txtAnio") = vto.Year.ToString
            dic("txtImpCuota") = Op.entero.ToString
            dic("txtDecimal") = Op.deci
            dic("txtCantCuotas") = Op.nro_cuotas.ToString
            dic("txtDescripcion") = Op.descripcion
            dic("B1") = "Grabar"
            If Not grabar Then
                If Sim IsNot Nothing Then
                    Sim.Payload = dic
                    Sim.Paso("P008_03", "NO ENVIADO (simulacion)")
                End If
                Return New ClsEcomResultado(True, "Simulacion completa. Se llego hasta el paso de grabar sin confirmar la operacion.")
            End If
            'Grabamos
            Dim sP008_03 = Post(Ruta("P008_03.asp"), dic)
            If PerdioCookie(sP008_03) Then                ' sesión vencida: no se grabó, re-loguear y reintentar
                If Reintentar(sP008_03) Then Continue For
                Return ResultadoCaido()
            End If
            Dim MsgEcom = ExtraerMensaje(sP008_03)
            Return New ClsEcomResultado(Not ContieneError(MsgEcom), If(MsgEcom = "", "Operacion enviada. Verifique en ECOM.", MsgEcom))
        Next
        Return New ClsEcomResultado(False, "No se pudo grabar la operacion (sesion vencida o respuesta inesperada de ECOM).")

    End Function
End Class
