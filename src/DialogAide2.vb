''' <summary>
''' Help box for the installation-type group, contrasting automatic replacement of normal.dotm with
''' copying to a chosen folder.
''' </summary>
Public Class DialogAide2
    Inherits DialogMessage7

    Public Sub New()
        Me.Text = "Aide : Type d'installation"
        Me.TextBox1.Text = "Automatique : le modèle remplace normal.dotm et s'ouvre à chaque démarrage de Word. À la demande : le modèle est copié dans le dossier de votre choix"
    End Sub
End Class
