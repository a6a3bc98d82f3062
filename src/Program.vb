Imports System.Configuration
Imports modEntities

''' <summary>
''' Arranque del modulo: abre la sesion (conexion, usuario y sucursal de App.config) y muestra
''' la cola de envios a ECOM, o con el argumento "proceso" el descuento de ECOM.
''' </summary>
Module Program

    <STAThread>
    Sub Main(args As String())
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)

        Try
            IniciarSesion()
        Catch ex As Exception
            MessageBox.Show("No se pudo iniciar la sesion: " & ex.Message, "modEcom", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        If args.Length > 0 AndAlso args(0).ToLower() = "proceso" Then
            Application.Run(New FrmProcesoEcom)
        Else
            Application.Run(New FrmEnvioMasivoEcom)
        End If
    End Sub

    ''' <summary>La sesion tal como la arma el sistema: conexion, usuario y sucursal.</summary>
    Public Sub IniciarSesion()
        ClsVariablesSesion.Iniciar(ConfigurationManager.ConnectionStrings("modEcom").ConnectionString,
                                   CInt(ConfigurationManager.AppSettings("UsuarioId")),
                                   CInt(ConfigurationManager.AppSettings("SucursalId")))
    End Sub

End Module
