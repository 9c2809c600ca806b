<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_Lanzador_Instalador
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar en el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblINFC2 = New System.Windows.Forms.Label()
        Me.botSAL = New System.Windows.Forms.Button()
        Me.img_ICO = New System.Windows.Forms.PictureBox()
        Me.prgEST = New System.Windows.Forms.ProgressBar()
        Me.lblINFC1 = New System.Windows.Forms.Label()
        CType(Me.img_ICO, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblINFC2
        '
        Me.lblINFC2.AutoSize = True
        Me.lblINFC2.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblINFC2.Location = New System.Drawing.Point(16, 80)
        Me.lblINFC2.Name = "lblINFC2"
        Me.lblINFC2.Size = New System.Drawing.Size(169, 13)
        Me.lblINFC2.TabIndex = 22
        Me.lblINFC2.Text = "Descargando: [APLICACION].exe"
        '
        'botSAL
        '
        Me.botSAL.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer), CType(CType(244, Byte), Integer))
        Me.botSAL.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.botSAL.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(160, Byte), Integer), CType(CType(160, Byte), Integer), CType(CType(160, Byte), Integer))
        Me.botSAL.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.botSAL.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.botSAL.Location = New System.Drawing.Point(320, 104)
        Me.botSAL.Name = "botSAL"
        Me.botSAL.Size = New System.Drawing.Size(85, 23)
        Me.botSAL.TabIndex = 21
        Me.botSAL.Text = "Cancelar"
        Me.botSAL.UseVisualStyleBackColor = False
        '
        'img_ICO
        '
        Me.img_ICO.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.img_ICO.Location = New System.Drawing.Point(16, 24)
        Me.img_ICO.Name = "img_ICO"
        Me.img_ICO.Size = New System.Drawing.Size(36, 36)
        Me.img_ICO.TabIndex = 20
        Me.img_ICO.TabStop = False
        '
        'prgEST
        '
        Me.prgEST.Location = New System.Drawing.Point(12, 108)
        Me.prgEST.Name = "prgEST"
        Me.prgEST.Size = New System.Drawing.Size(300, 16)
        Me.prgEST.TabIndex = 19
        '
        'lblINFC1
        '
        Me.lblINFC1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblINFC1.Location = New System.Drawing.Point(64, 24)
        Me.lblINFC1.Name = "lblINFC1"
        Me.lblINFC1.Size = New System.Drawing.Size(344, 44)
        Me.lblINFC1.TabIndex = 18
        Me.lblINFC1.Text = "El programa de instalación de [APLICACION] se está preparando. El asistente le gu" & _
    "iará durante el resto del proceso de instalación. Espere por favor."
        '
        'Form_Lanzador_Instalador
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.botSAL
        Me.ClientSize = New System.Drawing.Size(429, 175)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblINFC2)
        Me.Controls.Add(Me.botSAL)
        Me.Controls.Add(Me.img_ICO)
        Me.Controls.Add(Me.prgEST)
        Me.Controls.Add(Me.lblINFC1)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_Lanzador_Instalador"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Instalación de [APLICACION]"
        CType(Me.img_ICO, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblINFC2 As System.Windows.Forms.Label
    Friend WithEvents botSAL As System.Windows.Forms.Button
    Friend WithEvents img_ICO As System.Windows.Forms.PictureBox
    Friend WithEvents prgEST As System.Windows.Forms.ProgressBar
    Friend WithEvents lblINFC1 As System.Windows.Forms.Label

End Class
