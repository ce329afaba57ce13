''' <summary>
''' Notice that the template archive arrived, shown before its installation starts.
''' </summary>
Public Class DialogMessage2
    Inherits DialogMessage7

    Public Sub New()
        Me.Text = "Message : Modèle téléchargé"
        Me.TextBox1.Text = "Le modèle a été téléchargé. Cliquez sur OK pour lancer son installation"
    End Sub
End Class
