''' <summary>
''' Closing notice that both speech packages sit in the chosen folder and still need installing.
''' </summary>
Public Class DialogMessage8
    Inherits DialogMessage7

    Public Sub New()
        Me.Text = "Message : Téléchargements terminés"
        Me.TextBox1.Text = "Les deux fichiers sont téléchargés dans le dossier choisi : il reste à les installer"
    End Sub
End Class
