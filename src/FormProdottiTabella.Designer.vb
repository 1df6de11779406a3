<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormProdottiTabella
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    'Non modificarla mai con l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ButtonFLEX = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ButtonFLEX
        '
        Me.ButtonFLEX.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonFLEX.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonFLEX.Location = New System.Drawing.Point(24, 24)
        Me.ButtonFLEX.Name = "ButtonFLEX"
        Me.ButtonFLEX.Size = New System.Drawing.Size(172, 46)
        Me.ButtonFLEX.TabIndex = 0
        Me.ButtonFLEX.Text = "FLEX"
        Me.ButtonFLEX.UseVisualStyleBackColor = True
        '
        'FormProdottiTabella
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(794, 576)
        Me.Controls.Add(Me.ButtonFLEX)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "FormProdottiTabella"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Prodotti"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ButtonFLEX As System.Windows.Forms.Button
End Class
