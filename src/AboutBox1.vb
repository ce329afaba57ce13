''' <summary>
''' Shows the application title as the caption and the product name and version in the inherited
''' DialogMessage7 text box.
''' </summary>
Public Class AboutBox1
    Inherits DialogMessage7

    Public Sub New()
        Me.Text = "À propos de " + My.Application.Info.Title
        Me.TextBox1.Text = My.Application.Info.ProductName + vbCrLf + "Version " + My.Application.Info.Version.ToString()
    End Sub
End Class
