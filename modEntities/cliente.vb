Imports System.Data

''' <summary>
''' Asociado de la mutual: una entidad con ficha de cliente.
''' </summary>
Public Class cliente

    ''' <summary>
    ''' Every row carries cliente id, entidad_id and all entidad columns, which Cargar hands to
    ''' entidad.Cargar instead of running a second query.
    ''' </summary>
    Private Const SQL_CLIENTE As String = "SELECT c.id, c.entidad_id, e.* FROM cliente c JOIN entidad e ON e.id=c.entidad_id"

    Public Property id As Integer
    Public Property entidad_id As Integer
    Public Property nro_documento As Long
    Public Property AyN As String = ""

    Private _Entidad As entidad
    ''' <summary>
    ''' When nothing was set, the getter loads the entity by entidad_id on the session connection;
    ''' if no row matches, the returned entidad keeps id 0.
    ''' </summary>
    Public Property Entidad As entidad
        Get
            If _Entidad Is Nothing Then
                _Entidad = New entidad
                _Entidad.FillByEntidad(entidad_id, ClsVariablesSesion.Instancia.getConn)
            End If
            Return _Entidad
        End Get
        Set(value As entidad)
            _Entidad = value
        End Set
    End Property

    ''' <summary>Los clientes cuyos documentos estan en la lista; con cargarEntidad se trae
    ''' tambien la entidad completa de cada uno.</summary>
    Public Shared Function FillListByClienteDnis(dnis As List(Of UInteger), conn As MySqlConnection, cargarEntidad As Boolean) As List(Of cliente)
        Dim _Lista As New List(Of cliente)
        ' Returns early because an empty list would produce "IN ()", which is not valid SQL.
        If dnis.Count = 0 Then Return _Lista
        Dim pares As New List(Of Object)
        For i As Integer = 0 To dnis.Count - 1
            pares.Add("?d" & i)
            pares.Add(dnis(i))
        Next
        Dim nombres = String.Join(",", Enumerable.Range(0, dnis.Count).Select(Function(i) "?d" & i))
        ' No match gives an empty list; a document shared by several entities, or an entity with
        ' several cliente rows, yields one cliente per row.
        For Each r As DataRow In Tabla(SQL_CLIENTE & " WHERE e.nro_documento IN (" & nombres & ")", conn, Nothing, pares.ToArray).Rows
            Dim c As New cliente
            c.Cargar(r)
            ' The extra read fills the jurisdiction characteristic that Cargar cannot take from
            ' the joined row, at the cost of two more queries per client.
            If cargarEntidad Then c.Entidad.FillByEntidad(c.entidad_id, conn)
            _Lista.Add(c)
        Next
        Return _Lista
    End Function

    ''' <summary>Carga el cliente con ese documento (el de mayor entidad_id si hay varios).</summary>
    Public Sub FillListByDni(dni As UInteger, conn As MySqlConnection)
        ' With DESC and LIMIT 1, the highest entidad_id wins when a document repeats.
        Dim dt = Tabla(SQL_CLIENTE & " WHERE e.nro_documento=?dni ORDER BY c.entidad_id DESC LIMIT 1", conn, Nothing, "?dni", dni)
        ' When no row matches, the object is left as it was, so a new one keeps id 0.
        If dt.Rows.Count > 0 Then Cargar(dt.Rows(0))
    End Sub

    Private Sub Cargar(r As DataRow)
        id = Ent(r, "id")
        entidad_id = Ent(r, "entidad_id")
        _Entidad = New entidad
        _Entidad.Cargar(r)
        ' The row's id column holds the cliente id, which entidad.Cargar has just read as the
        ' entity id, so it is reset here.
        _Entidad.id = entidad_id
        ' Copied once at load time; later changes to Entidad do not update nro_documento or AyN.
        nro_documento = _Entidad.nro_documento
        AyN = _Entidad.AyN
    End Sub

End Class

''' <summary>Cliente vinculado a un asociado, con su jurisdiccion de cobro.</summary>
Public Class cliente_asociado

    Public Property id As Integer
    Public Property entidad_id As Integer
    Public Property jurisdiccion As String = ""

    Public Shared Function FillListByCliente(entidadId As Integer, conn As MySqlConnection) As List(Of cliente_asociado)
        ' Returns an empty list when the entity has no cliente_asociado rows.
        Return (From r In Tabla("SELECT id, entidad_id, jurisdiccion FROM cliente_asociado WHERE entidad_id=?id ORDER BY id", conn, Nothing, "?id", entidadId).Rows.Cast(Of DataRow)
                Select New cliente_asociado With {.id = Ent(r, "id"), .entidad_id = Ent(r, "entidad_id"), .jurisdiccion = Txt(r, "jurisdiccion")}).ToList
    End Function

End Class

Public Class proveedor

    Public Property id As Integer
    Public Property entidad_id As Integer
    Public Property legajo As Integer

    Public Sub FillByproveedor(proveedorId As Integer, conn As MySqlConnection)
        Dim dt = Tabla("SELECT id, entidad_id, legajo FROM proveedor WHERE id=?id", conn, Nothing, "?id", proveedorId)
        ' When the id is not found, all fields keep their previous values.
        If dt.Rows.Count = 0 Then Exit Sub
        id = Ent(dt.Rows(0), "id")
        entidad_id = Ent(dt.Rows(0), "entidad_id")
        legajo = Ent(dt.Rows(0), "legajo")
    End Sub

End Class
