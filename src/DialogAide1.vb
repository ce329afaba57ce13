''' <summary>
''' Help box for the Word-version group; it fills the inherited DialogMessage7 caption and text box.
''' </summary>
Public Class DialogAide1
    Inherits DialogMessage7

    Public Sub New()
        Me.Text = "Aide : Votre version Word"
        Me.TextBox1.Text = "Choisissez la version de Word installée sur votre ordinateur : Word 2007, Word 2010 ou Word 2013"
    End Sub
End Class
