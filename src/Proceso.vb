''' <summary>
''' Handles its base type's Load event with an empty handler, doing nothing.
''' </summary>
Public Class Proceso

    Private Sub Proceso_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
