''' <summary>
''' Notice that the template installation has finished, set at construction.
''' </summary>
Public Class DialogMessage3
    Inherits DialogMessage7

    Public Sub New()
        Me.Text = "Message : Fin de l'installation"
        Me.TextBox1.Text = "L'installation du modèle est terminée"
    End Sub
End Class
