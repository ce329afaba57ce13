''' <summary>
''' Warning shown before automatic installation puts the template in normal.dotm's place, keeping
''' the old file as normal0.dotm.
''' </summary>
Public Class DialogMessage4
    Inherits DialogMessage7

    Public Sub New()
        Me.Text = "Message : Installation automatique"
        Me.TextBox1.Text = "Le fichier normal.dotm de Word va être conservé sous le nom normal0.dotm et le modèle va prendre sa place. Cliquez sur OK pour continuer"
    End Sub
End Class
