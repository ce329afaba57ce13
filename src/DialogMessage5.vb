''' <summary>
''' Notice that the speech variant needs two further downloads; it comes before their folder choice.
''' </summary>
Public Class DialogMessage5
    Inherits DialogMessage7

    Public Sub New()
        Me.Text = "Message : Synthèse vocale"
        Me.TextBox1.Text = "La version avec synthèse vocale demande deux téléchargements. Cliquez sur OK pour les lancer"
    End Sub
End Class
