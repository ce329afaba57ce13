''' <summary>
''' Prompt shown before the first of the two speech packages is downloaded into the chosen folder.
''' </summary>
Public Class DialogMessage6
    Inherits DialogMessage7

    Public Sub New()
        Me.Text = "Message : Chargement Speech Platform"
        Me.TextBox1.Text = "Cliquez sur OK pour lancer le téléchargement de Speech Platform Runtime"
    End Sub
End Class
