' Shows the HTML report that a form puts into WebBrowser1.
Public Class ShowHTMLRpt
    Inherits System.Windows.Forms.Form

    Friend WebBrowser1 As New WebBrowser

    Public Sub New()
        Me.Text = "Report"
        Me.Size = New Size(1000, 700)
        Me.StartPosition = FormStartPosition.CenterScreen
        WebBrowser1.Dock = DockStyle.Fill
        Me.Controls.Add(WebBrowser1)
    End Sub
End Class
