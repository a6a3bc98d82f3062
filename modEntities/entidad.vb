Imports System.Data

''' <summary>
''' Persona o empresa del sistema (asociados, usuarios, la propia mutual).
''' </summary>
Public Class entidad

    ''' <summary>
    ''' Key looked up in entidad_caracteristica by FillByEntidad.
    ''' </summary>
    Public Const CARACTERISTICA_JURISDICCION As String = "CLIENTE.JURISDICCION"

    Public Property id As Integer
    Public Property apellido As String = ""
    Public Property nombre As String = ""
    Public Property tipo_documento As String = ""
    Public Property nro_documento As Long
    Public Property cuil As String = ""
    Public Property sexo As String = ""

    ''' <summary>
    ''' Set only by FillByEntidad; objects filled through Cargar alone, such as those built in
    ''' cliente.Cargar, keep "".
    ''' </summary>
    Private _vJurisdiccionEcom As String = ""

    ''' <summary>Apellido y nombre.</summary>
    Public ReadOnly Property AyN As String
        Get
            ' Trim removes the separating space when a part is empty: apellido "PEREZ" with nombre
            ' "" gives "PEREZ".
            Return (apellido & " " & nombre).Trim()
        End Get
    End Property

    ''' <summary>Valor de la caracteristica CLIENTE.JURISDICCION de la entidad.</summary>
    Public ReadOnly Property vJurisdiccionEcom As String
        Get
            Return _vJurisdiccionEcom
        End Get
    End Property

    Public Sub FillByEntidad(entidadId As Integer, conn As MySqlConnection)
        Dim dt = Tabla("SELECT * FROM entidad WHERE id=?id", conn, Nothing, "?id", entidadId)
        ' A missing row leaves every field unchanged, so a new object keeps id 0, which
        ' ClsVariablesSesion.Iniciar checks.
        If dt.Rows.Count = 0 Then Exit Sub
        Cargar(dt.Rows(0))
        ' If several rows match, the first one returned is used; none gives "".
        Dim car = Tabla("SELECT valor FROM entidad_caracteristica WHERE entidad_id=?id AND caracteristica=?car", conn, Nothing, "?id", entidadId, "?car", CARACTERISTICA_JURISDICCION)
        _vJurisdiccionEcom = If(car.Rows.Count = 0, "", Txt(car.Rows(0), "valor"))
    End Sub

    Friend Sub Cargar(r As DataRow)
        id = Ent(r, "id")
        apellido = Txt(r, "apellido")
        nombre = Txt(r, "nombre")
        tipo_documento = Txt(r, "tipo_documento")
        ' Read as Long instead of through Ent, which converts to Integer and would fail for values
        ' above the Integer range.
        nro_documento = If(IsDBNull(r("nro_documento")), 0, CLng(r("nro_documento")))
        cuil = Txt(r, "cuil")
        sexo = Txt(r, "sexo")
    End Sub

End Class

Public Class sucursal

    Public Property id As Integer
    Public Property entidad_id As Integer
    Public Property nombre As String = ""

    Public Sub FillBySucursal(sucursalId As Integer, conn As MySqlConnection)
        Dim dt = Tabla("SELECT id, entidad_id, nombre FROM sucursal WHERE id=?id", conn, Nothing, "?id", sucursalId)
        ' When no row is found, id stays 0, which ClsVariablesSesion.Iniciar treats as a missing
        ' branch.
        If dt.Rows.Count = 0 Then Exit Sub
        id = Ent(dt.Rows(0), "id")
        entidad_id = Ent(dt.Rows(0), "entidad_id")
        nombre = Txt(dt.Rows(0), "nombre")
    End Sub

End Class
