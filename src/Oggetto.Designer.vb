Partial Class Oggetto

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        ' 
        ' Oggetto
        ' 
        Me.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.Name = "Oggetto"
        Me.Size = New System.Drawing.Size(50, 50)
        Me.ResumeLayout(False)

    End Sub

End Class
