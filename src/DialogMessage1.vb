''' <summary>
''' Notice shown before the template download; the tests answer it with OK.
''' </summary>
Public Class DialogMessage1
    Inherits DialogMessage7

    Public Sub New()
        Me.Text = "Message : Téléchargement du modèle"
        Me.TextBox1.Text = "Cliquez sur OK pour lancer le téléchargement du modèle"
    End Sub
End Class
