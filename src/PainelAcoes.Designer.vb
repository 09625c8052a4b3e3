<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class PainelAcoes
    Inherits System.Windows.Forms.UserControl

    'OBSERVAÇÃO: o procedimento a seguir é exigido pelo Windows Form Designer
    'Não o modifique usando o editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.btnImportarChaves = New System.Windows.Forms.Button()
        Me.btnPastaDestino = New System.Windows.Forms.Button()
        Me.btnTransferirXMLs = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnImportarChaves
        '
        Me.btnImportarChaves.Location = New System.Drawing.Point(12, 12)
        Me.btnImportarChaves.Name = "btnImportarChaves"
        Me.btnImportarChaves.Size = New System.Drawing.Size(176, 30)
        Me.btnImportarChaves.TabIndex = 0
        Me.btnImportarChaves.Text = "Importar chaves"
        '
        'btnPastaDestino
        '
        Me.btnPastaDestino.Location = New System.Drawing.Point(12, 50)
        Me.btnPastaDestino.Name = "btnPastaDestino"
        Me.btnPastaDestino.Size = New System.Drawing.Size(176, 30)
        Me.btnPastaDestino.TabIndex = 1
        Me.btnPastaDestino.Text = "Pasta destino"
        '
        'btnTransferirXMLs
        '
        Me.btnTransferirXMLs.Location = New System.Drawing.Point(12, 88)
        Me.btnTransferirXMLs.Name = "btnTransferirXMLs"
        Me.btnTransferirXMLs.Size = New System.Drawing.Size(176, 30)
        Me.btnTransferirXMLs.TabIndex = 2
        Me.btnTransferirXMLs.Text = "Transferir XMLs"
        '
        'PainelAcoes
        '
        Me.Controls.Add(Me.btnTransferirXMLs)
        Me.Controls.Add(Me.btnPastaDestino)
        Me.Controls.Add(Me.btnImportarChaves)
        Me.Name = "PainelAcoes"
        Me.Size = New System.Drawing.Size(200, 130)
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents btnImportarChaves As System.Windows.Forms.Button
    Friend WithEvents btnPastaDestino As System.Windows.Forms.Button
    Friend WithEvents btnTransferirXMLs As System.Windows.Forms.Button

End Class
