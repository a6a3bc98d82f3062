''' <summary>
''' El aspecto del sistema (letra y colores) aplicado a un formulario.
''' </summary>
Public Class ClsEstilo

    Private Shared ReadOnly Fondo As Color = Color.WhiteSmoke
    Private Shared ReadOnly FondoAlterno As Color = Color.AliceBlue

    ''' <summary>
    ''' Sets the font and background on the form itself, then styles every control nested below it.
    ''' </summary>
    Public Shared Sub AplicarEstilo(form As Form, sesion As modEntities.ClsVariablesSesion)
        form.Font = New Font("Tahoma", 8.25F)
        form.BackColor = Fondo
        AplicarA(form.Controls)
    End Sub

    Private Shared Sub AplicarA(controles As Control.ControlCollection)
        For Each c As Control In controles
            Dim dgv = TryCast(c, DataGridView)
            If dgv IsNot Nothing Then
                dgv.BackgroundColor = Color.White
                dgv.AlternatingRowsDefaultCellStyle.BackColor = FondoAlterno
            End If
            ' Recurses into every control, not only grids, so grids placed inside panels, tabs or
            ' group boxes are styled too.
            AplicarA(c.Controls)
        Next
    End Sub

End Class
