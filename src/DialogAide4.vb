''' <summary>
''' Help box for the template-source group: download from the server, or use an already downloaded
''' local .zip.
''' </summary>
Public Class DialogAide4
    Inherits DialogMessage7

    Public Sub New()
        Me.Text = "Aide : Recherche des modèles"
        Me.TextBox1.Text = "Sur internet : l'installateur télécharge le modèle. En locale : indiquez le dossier où se trouve l'archive .zip du modèle déjà téléchargée"
    End Sub
End Class
