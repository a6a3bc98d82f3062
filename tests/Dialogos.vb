Imports System.Reflection

''' <summary>
''' Contesta, como lo haria el usuario, los dialogos modales (avisos, preguntas, elegir archivo)
''' que abre una accion de un formulario, en orden, y guarda el texto de cada uno.
''' </summary>
Public Class Dialogos
    Implements IDisposable

    Private ReadOnly _Respuestas As Queue(Of Action(Of Form))
    Private ReadOnly _Vistos As New HashSet(Of Form)
    Private ReadOnly _Timer As New Timer With {.Interval = 150}
    Public ReadOnly Property Textos As New List(Of String)

    Public Sub New(ParamArray respuestas() As Action(Of Form))
        _Respuestas = New Queue(Of Action(Of Form))(respuestas)
        _Vistos.UnionWith(Application.OpenForms.Cast(Of Form))
        AddHandler _Timer.Tick, AddressOf Revisar
        _Timer.Start()
    End Sub

    Private Sub Revisar(sender As Object, e As EventArgs)
        For Each f In Application.OpenForms.Cast(Of Form).ToList
            If _Vistos.Contains(f) OrElse Not f.Visible OrElse Not f.Modal Then Continue For
            _Vistos.Add(f)
            Dim campo = f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            Textos.Add(f.Text & ": " & If(campo Is Nothing, String.Join(" ", Todos(f).OfType(Of TextBox).Select(Function(t) t.Text)), CStr(campo.GetValue(f))))
            If _Respuestas.Count > 0 Then _Respuestas.Dequeue()(f) Else f.Close()
        Next
    End Sub

    ''' <summary>Aprieta el boton con ese texto.</summary>
    Public Shared Function Boton(texto As String) As Action(Of Form)
        Return Sub(f) Todos(f).OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = texto).PerformClick()
    End Function

    ''' <summary>Escribe la ruta en el nombre de archivo del dialogo y lo acepta.</summary>
    Public Shared Function Archivo(ruta As String) As Action(Of Form)
        Return Sub(f)
                   Todos(f).OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = ruta
                   Todos(f).OfType(Of Button).First(Function(b) {"Open", "Save", "Abrir", "Guardar"}.Contains(b.Text.Replace("&", ""))).PerformClick()
               End Sub
    End Function

    ''' <summary>Escribe en la caja de texto del dialogo (InputBox) y lo acepta.</summary>
    Public Shared Function Escribir(texto As String) As Action(Of Form)
        Return Sub(f)
                   Todos(f).OfType(Of TextBox).First.Text = texto
                   Boton("OK")(f)
               End Sub
    End Function

    Private Shared Function Todos(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(h) {h}.Concat(Todos(h)))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _Timer.Stop()
        _Timer.Dispose()
    End Sub

End Class
