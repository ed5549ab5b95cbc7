' The ERP host's part and no more: the parameter string from the command line goes to
' DRARELIO.MAINCLASS, and the form that CallForm returns is shown with ShowDialog.
Module Program
    Sub Main(ByVal args() As String)
        Dim host As New DRARELIO.MAINCLASS
        host.CallForm(args(0)).ShowDialog()
    End Sub
End Module
