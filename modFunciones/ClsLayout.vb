''' <summary>
''' Ventana chica con una barra de progreso, para los procesos largos.
''' </summary>
Public Class ClsLayout

    Private _Ventana As Form
    Private _Barra As ProgressBar

    Public Sub AbrirBarraProgreso(maximo As Integer, texto As String, estilo As ProgressBarStyle)
        ' Closes and disposes any window this instance still has open, so each instance shows at
        ' most one progress window.
        CerrarBarraProgreso()
        _Ventana = New Form With {.Text = texto, .FormBorderStyle = FormBorderStyle.FixedToolWindow, .ControlBox = False,
                                  .StartPosition = FormStartPosition.CenterScreen, .ClientSize = New Size(300, 50), .ShowInTaskbar = False}
        ' A maximo of 0 or less becomes 1. For example, maximo = 0 gives Maximum = 1, which avoids
        ' the exception ProgressBar throws for a negative maximum.
        _Barra = New ProgressBar With {.Style = estilo, .Minimum = 0, .Maximum = Math.Max(maximo, 1), .Dock = DockStyle.Fill}
        _Ventana.Controls.Add(_Barra)
        _Ventana.Show()
        ' Show does not block, so DoEvents lets the new window paint before the caller starts its
        ' long work on the UI thread.
        Application.DoEvents()
    End Sub

    Public Sub CerrarBarraProgreso()
        ' Returns without doing anything when no window is open, which lets AbrirBarraProgreso
        ' call this first every time.
        If _Ventana Is Nothing Then Exit Sub
        _Ventana.Close()
        _Ventana.Dispose()
        _Ventana = Nothing
    End Sub

End Class
