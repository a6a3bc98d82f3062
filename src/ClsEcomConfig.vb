Imports modEntities

''' <summary>
''' Configuración de la integración con ECOM Chaco. Usa la tabla de parámetros de la
''' mutual (modEntities.parametro), igual que el resto de la configuración del sistema.
'''
''' Parámetros:
'''   - USA_ECOM: si la mutual informa a ECOM los descuentos por haberes.
'''   - CARGA_ECOM_AUTOMATICA: si al facturar se encola la operación para ECOM.
'''   - ECOM_URL: URL base del portal.
'''   - ECOM_ASOCIACION: nro de asociación de la mutual en ECOM.
'''   - ECOM_JURISDICCION_DEFECTO: jurisdicción a usar cuando el asociado no la tiene.
'''   - ECOM_USUARIO: usuario del portal.
'''   - ECOM_CLAVE: clave del portal, cifrada con AES (ver Cifrar/Descifrar).
'''   - ECOM_PROVEEDOR_SERVICIOS: legajo de proveedor para operaciones sin orden de beneficio.
'''
''' NOTA DE SEGURIDAD: la clave se guarda CIFRADA en la base (AES con sal y frase fijas en
''' el código). Es disuasión contra el ojo casual, no un secreto real.
''' </summary>
Public Class ClsEcomConfig

    Public Const P_USA As String = "USA_ECOM"
    Public Const P_AUTOMATICA As String = "CARGA_ECOM_AUTOMATICA"
    Public Const P_URL As String = "ECOM_URL"
    Public Const P_ASOCIACION As String = "ECOM_ASOCIACION"
    Public Const P_USUARIO As String = "ECOM_USUARIO"
    Public Const P_CLAVE As String = "ECOM_CLAVE"
    Public Const P_JURISDICCION As String = "ECOM_JURISDICCION_DEFECTO"
    Public Const P_PROVEEDOR_SERVICIOS As String = "ECOM_PROVEEDOR_SERVICIOS"
    Public Const P_SUME_ENTIDAD As String = "ECOM_SUME_ENTIDAD"
    Public Const P_SUME_TIPO_SERVICIO As String = "ECOM_SUME_TIPO_SERVICIO"
    Public Const P_SUME_TIPO_SERVICIO_ORDEN As String = "ECOM_SUME_TIPO_SERVICIO_ORDEN"

    ' Valor por defecto de la URL del portal.
    Private Const URL_DEFECTO As String = "https://ww3.ecomchaco.com.ar"

    ' ----- Cifrado de la clave (AES con sal) -----
    ' Prefijo que marca un valor ya cifrado, y la frase con la que se deriva la clave AES.
    Private Const PREFIJO_CIFRADO As String = "enc:"
    Private Const FRASE As String = "FRASE_PLACEHOLDER"
    Private Shared ReadOnly SAL As Byte() = System.Text.Encoding.ASCII.GetBytes("SAL_PLACEHOLDER")

    Public Shared ReadOnly Property UsaEcom() As Boolean
        Get
            ' Only the exact string "1" turns this on; any other stored value counts as off.
            Return modEntities.parametro.GetValor(P_USA, "0", "1=La mutual informa a ECOM Chaco los descuentos por haberes al facturar. 0=No trabaja con ECOM.", ClsEnumerados.Acceso.SoloGrupoAdministrador, "VENTA") = "1"
        End Get
    End Property

    Public Shared ReadOnly Property CargaAutomatica() As Boolean
        Get
            ' As with UsaEcom, only "1" enables automatic queuing.
            Return modEntities.parametro.GetValor(P_AUTOMATICA, "0", "Si esta en 1, al facturar a un asociado se encola automaticamente la operacion para enviar a ECOM.") = "1"
        End Get
    End Property

    Public Shared ReadOnly Property Url() As String
        Get
            Return modEntities.parametro.GetValor(P_URL, URL_DEFECTO, "URL base del portal de Mutuales de ECOM Chaco.")
        End Get
    End Property

    Public Shared ReadOnly Property Asociacion() As String
        Get
            Return modEntities.parametro.GetValor(P_ASOCIACION, "", "Nro de asociacion de la mutual en ECOM (viaja en Param10 y txtnAso).")
        End Get
    End Property

    Public Shared ReadOnly Property JurisdiccionDefecto() As String
        Get
            Return modEntities.parametro.GetValor(P_JURISDICCION, "", "Jurisdiccion a usar cuando el asociado no la tiene cargada.")
        End Get
    End Property

    ''' <summary>
    ''' Legajo de proveedor que se informa a ECOM cuando la operación no viaja asociada a una
    ''' orden de beneficio (ventas, recetas, egresos propios). Se guarda en la tabla de
    ''' parámetros a través de la pantalla de configuración.
    ''' </summary>
    Public Shared ReadOnly Property ProveedorServicios() As String
        Get
            Return modEntities.parametro.GetValor(P_PROVEEDOR_SERVICIOS, "", "Legajo de proveedor que se informa a ECOM en las operaciones por venta de servicios (sin orden de beneficio).")
        End Get
    End Property

    ''' <summary>Identificador de la mutual en SUME; si no esta cargado, el nro de asociacion.</summary>
    Public Shared ReadOnly Property EntidadSume() As String
        Get
            Dim _Entidad As String = modEntities.parametro.GetValor(P_SUME_ENTIDAD, "", "Identificador de la mutual en SUME (EntidadId del archivo). Vacio = ECOM_ASOCIACION.")
            Return If(_Entidad <> "", _Entidad, Asociacion)
        End Get
    End Property

    ''' <summary>Tipo de servicio SUME de los adelantos de sueldo (ventas de servicios).</summary>
    Public Shared ReadOnly Property TipoServicioSume() As Integer
        Get
            Return CInt(Val(modEntities.parametro.GetValor(P_SUME_TIPO_SERVICIO, "1", "Tipo de servicio SUME para adelantos de sueldo (ventas de servicios).")))
        End Get
    End Property

    ''' <summary>Tipo de servicio SUME de las ordenes de compra (ordenes de beneficio).</summary>
    Public Shared ReadOnly Property TipoServicioSumeOrden() As Integer
        Get
            Return CInt(Val(modEntities.parametro.GetValor(P_SUME_TIPO_SERVICIO_ORDEN, "2", "Tipo de servicio SUME para ordenes de compra (ordenes de beneficio).")))
        End Get
    End Property

    ' Credenciales del portal: solo administrador.
    Public Shared ReadOnly Property Usuario() As String
        Get
            Return modEntities.parametro.GetValor(P_USUARIO, "", "Usuario del portal de Mutuales de ECOM Chaco.", ClsEnumerados.Acceso.SoloGrupoAdministrador)
        End Get
    End Property

    Public Shared ReadOnly Property Clave() As String
        Get
            ' The stored value may be plain text from before encryption. Descifrar accepts both
            ' forms.
            Return Descifrar(modEntities.parametro.GetValor(P_CLAVE, "", "Clave del portal de Mutuales de ECOM Chaco (cifrada).", ClsEnumerados.Acceso.SoloGrupoAdministrador))
        End Get
    End Property

    ''' <summary>True si están cargadas la URL, la asociación, el usuario y la clave.</summary>
    Public Shared ReadOnly Property EstaConfigurado() As Boolean
        Get
            ' Only these four values are required; the default jurisdiction and the provider file
            ' may be empty. Each property reads the parameter table, and Clave also decrypts.
            Return Url <> "" AndAlso Asociacion <> "" AndAlso Usuario <> "" AndAlso Clave <> ""
        End Get
    End Property

    ''' <summary>Graba todos los parámetros de una sola vez (se usa desde la pantalla de
    ''' configuración).</summary>
    Public Shared Sub Guardar(ByVal url As String, ByVal asociacion As String, ByVal jurisdiccion As String, ByVal usuario As String, ByVal clave As String, ByVal proveedorServicios As String)
        modEntities.parametro.SetValor(P_URL, url, "URL base del portal de Mutuales de ECOM Chaco.", 0, ClsEnumerados.Acceso.SoloGrupoAdministrador, "")
        modEntities.parametro.SetValor(P_ASOCIACION, asociacion, "Nro de asociacion de la mutual en ECOM (viaja en Param10 y txtnAso).", 0, ClsEnumerados.Acceso.SoloGrupoAdministrador, "")
        modEntities.parametro.SetValor(P_JURISDICCION, jurisdiccion, "Jurisdiccion a usar cuando el asociado no la tiene cargada.", 0, ClsEnumerados.Acceso.SoloGrupoAdministrador, "")
        modEntities.parametro.SetValor(P_USUARIO, usuario, "Usuario del portal de Mutuales de ECOM Chaco.", 0, ClsEnumerados.Acceso.SoloGrupoAdministrador, "")
        ' The password is encrypted just before storing. Clave decrypts it on every read, so
        ' callers only ever handle plain text.
        modEntities.parametro.SetValor(P_CLAVE, Cifrar(clave), "Clave del portal de Mutuales de ECOM Chaco (cifrada).", 0, ClsEnumerados.Acceso.SoloGrupoAdministrador, "")
        modEntities.parametro.SetValor(P_PROVEEDOR_SERVICIOS, proveedorServicios, "Legajo de proveedor que se informa a ECOM en las operaciones por venta de servicios (sin orden de beneficio).", 0, ClsEnumerados.Acceso.SoloGrupoAdministrador, "")
    End Sub

    ''' <summary>Prende o apaga el trabajo con ECOM (se usa desde la pantalla de configuración,
    ''' como Guardar).</summary>
    Public Shared Sub SetUsaEcom(ByVal usa As Boolean)
        ' Writes "1" or "0" with the same description, access level and "VENTA" group that UsaEcom
        ' passes when reading, so both calls keep the parameter consistent.
        modEntities.parametro.SetValor(P_USA, If(usa, "1", "0"), "1=La mutual informa a ECOM Chaco los descuentos por haberes al facturar. 0=No trabaja con ECOM.", 0, ClsEnumerados.Acceso.SoloGrupoAdministrador, "VENTA")
    End Sub

    ''' <summary>Prende o apaga la carga automática al facturar.</summary>
    Public Shared Sub SetCargaAutomatica(ByVal activa As Boolean)
        ' Writes "1" or "0", the only values CargaAutomatica distinguishes.
        modEntities.parametro.SetValor(P_AUTOMATICA, If(activa, "1", "0"), "Si esta en 1, al facturar a un asociado se encola automaticamente la operacion para enviar a ECOM.", 0, ClsEnumerados.Acceso.SoloGrupoAdministrador, "")
    End Sub

    ''' <summary>
    ''' Crea el cliente web con las credenciales configuradas. Si todavía no están cargadas,
    ''' abre la pantalla de configuración y, con las credenciales recién cargadas, devuelve el
    ''' cliente ya listo. Si el usuario cancela la carga, devuelve Nothing. Así cualquier botón
    ''' que necesite ECOM simplemente pide lo que le falta.
    ''' </summary>
    ''' <param name="pedirSiFalta">Si es False y faltan credenciales, en lugar de abrir la
    ''' pantalla devuelve Nothing (para no molestar en lugares silenciosos).</param>
    Public Shared Function CrearCliente(Optional ByVal pedirSiFalta As Boolean = True) As modEcom.ClsEcomWeb
        ' When the credentials are already complete, no dialog is shown.
        If Not EstaConfigurado Then
            ' With pedirSiFalta False, the caller gets Nothing and no form opens.
            If Not pedirSiFalta Then Return Nothing
            Using dlg As New DlgCredencialesEcom()
                If dlg.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return Nothing
            End Using
            ' Checked again because an OK result does not prove all four values were saved.
            If Not EstaConfigurado Then Return Nothing
        End If
        ' The properties are read again here, so values just saved in the dialog are used.
        Return New modEcom.ClsEcomWeb(Url, Usuario, Clave, Asociacion)
    End Function

#Region " Cifrado AES (con sal) de la clave almacenada "

    ''' <summary>Crea un algoritmo de cifrado con clave y vector derivados de FRASE y SAL
    ''' (PBKDF2).</summary>
    Private Shared Function CrearAlgoritmo() As System.Security.Cryptography.Rijndael
        ' The key takes the first 32 derived bytes and the IV the next 16. Swapping the order, or
        ' changing FRASE, SAL or the 1000 iterations, leaves every stored enc: value unreadable.
        Dim derivador As New System.Security.Cryptography.Rfc2898DeriveBytes(FRASE, SAL, 1000)
        Dim alg As System.Security.Cryptography.Rijndael = System.Security.Cryptography.Rijndael.Create()
        ' A 32-byte key gives AES-256, and the 16-byte IV matches the 128-bit block size. The
        ' derivation is fixed, so a given password always encrypts to the same text.
        alg.Key = derivador.GetBytes(32)
        alg.IV = derivador.GetBytes(16)
        Return alg
    End Function

    ''' <summary>Cifra el texto en base64, con el prefijo enc: para reconocerlo después.</summary>
    Public Shared Function Cifrar(ByVal texto As String) As String
        ' An empty or null password stays "" with no prefix, so Clave reads back "" and
        ' EstaConfigurado is False.
        If String.IsNullOrEmpty(texto) Then Return ""
        Try
            Using alg As System.Security.Cryptography.Rijndael = CrearAlgoritmo()
                Using ms As New System.IO.MemoryStream()
                    Using cs As New System.Security.Cryptography.CryptoStream(ms, alg.CreateEncryptor(), System.Security.Cryptography.CryptoStreamMode.Write)
                        Dim datos() As Byte = System.Text.Encoding.UTF8.GetBytes(texto)
                        cs.Write(datos, 0, datos.Length)
                        ' This writes the final padded block into ms. Without it, ToArray would
                        ' miss the last block.
                        cs.FlushFinalBlock()
                    End Using
                    ' For example, a 10-byte password pads to 16 bytes, which is 24 base64
                    ' characters, so 28 with "enc:".
                    Return PREFIJO_CIFRADO & System.Convert.ToBase64String(ms.ToArray())
                End Using
            End Using
        Catch ex As Exception
            Return texto
        End Try
    End Function

    ''' <summary>Descifra un valor guardado. Si no tiene el prefijo enc: (valor antiguo sin
    ''' cifrar) lo devuelve tal cual, así la migración es transparente.</summary>
    Public Shared Function Descifrar(ByVal valor As String) As String
        If String.IsNullOrEmpty(valor) Then Return ""
        ' A stored value without the prefix is treated as plain text and returned unchanged.
        If Not valor.StartsWith(PREFIJO_CIFRADO) Then Return valor
        Try
            Dim datos() As Byte = System.Convert.FromBase64String(valor.Substring(PREFIJO_CIFRADO.Length))
            Using alg As System.Security.Cryptography.Rijndael = CrearAlgoritmo()
                Using ms As New System.IO.MemoryStream(datos)
                    Using cs As New System.Security.Cryptography.CryptoStream(ms, alg.CreateDecryptor(), System.Security.Cryptography.CryptoStreamMode.Read)
                        Using sr As New System.IO.StreamReader(cs, System.Text.Encoding.UTF8)
                            Return sr.ReadToEnd()
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Any failure here, such as bad base64, a different key or bad padding, yields "".
            ' EstaConfigurado then turns False and CrearCliente asks for credentials again.
            Return ""
        End Try
    End Function

#End Region

End Class
