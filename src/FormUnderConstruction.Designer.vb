<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormUnderConstruction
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormUnderConstruction))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ButtonBACK = New System.Windows.Forms.Button()
        Me.ButtonEXIT = New System.Windows.Forms.Button()
        Me.TextBoxMSG = New System.Windows.Forms.TextBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(307, 185)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(172, 168)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 14
        Me.PictureBox1.TabStop = False
        '
        'ButtonBACK
        '
        Me.ButtonBACK.FlatAppearance.BorderSize = 0
        Me.ButtonBACK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonBACK.Image = CType(resources.GetObject("ButtonBACK.Image"), System.Drawing.Image)
        Me.ButtonBACK.Location = New System.Drawing.Point(676, 518)
        Me.ButtonBACK.Name = "ButtonBACK"
        Me.ButtonBACK.Size = New System.Drawing.Size(46, 46)
        Me.ButtonBACK.TabIndex = 21
        Me.ButtonBACK.TabStop = False
        Me.ButtonBACK.UseVisualStyleBackColor = True
        '
        'ButtonEXIT
        '
        Me.ButtonEXIT.FlatAppearance.BorderSize = 0
        Me.ButtonEXIT.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonEXIT.Image = CType(resources.GetObject("ButtonEXIT.Image"), System.Drawing.Image)
        Me.ButtonEXIT.Location = New System.Drawing.Point(736, 518)
        Me.ButtonEXIT.Name = "ButtonEXIT"
        Me.ButtonEXIT.Size = New System.Drawing.Size(46, 46)
        Me.ButtonEXIT.TabIndex = 20
        Me.ButtonEXIT.TabStop = False
        Me.ButtonEXIT.UseVisualStyleBackColor = True
        '
        'TextBoxMSG
        '
        Me.TextBoxMSG.BackColor = System.Drawing.Color.White
        Me.TextBoxMSG.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBoxMSG.Cursor = System.Windows.Forms.Cursors.Default
        Me.TextBoxMSG.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxMSG.Location = New System.Drawing.Point(393, 531)
        Me.TextBoxMSG.Name = "TextBoxMSG"
        Me.TextBoxMSG.ReadOnly = True
        Me.TextBoxMSG.Size = New System.Drawing.Size(277, 28)
        Me.TextBoxMSG.TabIndex = 22
        Me.TextBoxMSG.TabStop = False
        Me.TextBoxMSG.Text = "ITALIANO"
        Me.TextBoxMSG.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'FormUnderConstruction
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(794, 576)
        Me.Controls.Add(Me.TextBoxMSG)
        Me.Controls.Add(Me.ButtonBACK)
        Me.Controls.Add(Me.ButtonEXIT)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "FormUnderConstruction"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Under Construction"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ButtonBACK As System.Windows.Forms.Button
    Friend WithEvents ButtonEXIT As System.Windows.Forms.Button
    Friend WithEvents TextBoxMSG As System.Windows.Forms.TextBox
End Class
