''' <summary>
''' Help box for the ribbon group; speech variants exist only for the 2010 and 2013 versions.
''' </summary>
Public Class DialogAide3
    Inherits DialogMessage7

    Public Sub New()
        Me.Text = "Aide : Version du Ruban"
        Me.TextBox1.Text = "Choisissez le ruban : Enfant Primaire, Collège ou Adaptateur. La synthèse vocale existe pour Word 2010 et Word 2013"
    End Sub
End Class
