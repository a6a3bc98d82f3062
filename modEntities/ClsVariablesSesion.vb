''' <summary>
''' Datos de la sesion: la conexion unica a la base, el usuario y la sucursal.
''' La conexion es una sola para todo el sistema: cada lector se cierra antes del
''' siguiente comando.
''' </summary>
Public Class ClsVariablesSesion

    Private Shared _Instancia As ClsVariablesSesion

    Public Shared ReadOnly Property Instancia As ClsVariablesSesion
        Get
            If _Instancia Is Nothing Then Throw New Exception("La sesion no esta iniciada.")
            Return _Instancia
        End Get
    End Property

    Private ReadOnly _CadenaConexion As String
    Private _Conn As MySqlConnection

    Public Property Usuario As entidad
    Public Property Sucursal As sucursal

    Private Sub New(cadenaConexion As String)
        _CadenaConexion = cadenaConexion
    End Sub

    ''' <summary>Abre la sesion con el usuario y la sucursal indicados.</summary>
    Public Shared Sub Iniciar(cadenaConexion As String, usuarioId As Integer, sucursalId As Integer)
        If _Instancia IsNot Nothing AndAlso _Instancia._Conn IsNot Nothing Then _Instancia._Conn.Close()
        _Instancia = New ClsVariablesSesion(cadenaConexion)
        _Instancia.Usuario = New entidad()
        _Instancia.Usuario.FillByEntidad(usuarioId, _Instancia.getConn)
        If _Instancia.Usuario.id = 0 Then Throw New Exception("No existe el usuario " & usuarioId & ".")
        _Instancia.Sucursal = New sucursal()
        _Instancia.Sucursal.FillBySucursal(sucursalId, _Instancia.getConn)
        If _Instancia.Sucursal.id = 0 Then Throw New Exception("No existe la sucursal " & sucursalId & ".")
    End Sub

    ''' <summary>La conexion de la sesion, abierta.</summary>
    Public Function getConn() As MySqlConnection
        If _Conn Is Nothing Then _Conn = New MySqlConnection(_CadenaConexion)
        If _Conn.State <> Data.ConnectionState.Open Then _Conn.Open()
        Return _Conn
    End Function

End Class
