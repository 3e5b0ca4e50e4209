<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class eFirma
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
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(eFirma))
        Me.SignDataButton = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.SUBJECTText = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.IDText = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.CiaLabel = New System.Windows.Forms.Label()
        Me.VigenciaLabel = New System.Windows.Forms.Label()
        Me.NombreLabel = New System.Windows.Forms.Label()
        Me.ReadCertificateButton = New System.Windows.Forms.Button()
        Me.pb_tiempo = New System.Windows.Forms.ProgressBar()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.timer_firma = New System.Windows.Forms.Timer(Me.components)
        Me.lb_time = New System.Windows.Forms.Label()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.VersionLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.LoadingLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.GroupBox1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SignDataButton
        '
        Me.SignDataButton.Image = Global.Zaltetro.FacturaEnLinea.CertificateTool.My.Resources.Resources.icon
        Me.SignDataButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SignDataButton.Location = New System.Drawing.Point(334, 246)
        Me.SignDataButton.Name = "SignDataButton"
        Me.SignDataButton.Size = New System.Drawing.Size(111, 23)
        Me.SignDataButton.TabIndex = 19
        Me.SignDataButton.Text = "Autorizar"
        Me.SignDataButton.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(19, 59)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(43, 13)
        Me.Label4.TabIndex = 18
        Me.Label4.Text = "Subject"
        '
        'SUBJECTText
        '
        Me.SUBJECTText.Location = New System.Drawing.Point(19, 75)
        Me.SUBJECTText.Name = "SUBJECTText"
        Me.SUBJECTText.ReadOnly = True
        Me.SUBJECTText.Size = New System.Drawing.Size(378, 20)
        Me.SUBJECTText.TabIndex = 17
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(19, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(18, 13)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "ID"
        '
        'IDText
        '
        Me.IDText.Location = New System.Drawing.Point(19, 36)
        Me.IDText.Name = "IDText"
        Me.IDText.ReadOnly = True
        Me.IDText.Size = New System.Drawing.Size(248, 20)
        Me.IDText.TabIndex = 15
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.PictureBox1)
        Me.GroupBox1.Controls.Add(Me.CiaLabel)
        Me.GroupBox1.Controls.Add(Me.VigenciaLabel)
        Me.GroupBox1.Controls.Add(Me.NombreLabel)
        Me.GroupBox1.Controls.Add(Me.SUBJECTText)
        Me.GroupBox1.Controls.Add(Me.IDText)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.ReadCertificateButton)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(34, 17)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(411, 213)
        Me.GroupBox1.TabIndex = 20
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Datos de Certificado"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = Global.Zaltetro.FacturaEnLinea.CertificateTool.My.Resources.Resources.Orange_Token_Icon
        Me.PictureBox1.Location = New System.Drawing.Point(7, 114)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(58, 72)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 22
        Me.PictureBox1.TabStop = False
        '
        'CiaLabel
        '
        Me.CiaLabel.AutoSize = True
        Me.CiaLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CiaLabel.Location = New System.Drawing.Point(71, 149)
        Me.CiaLabel.Name = "CiaLabel"
        Me.CiaLabel.Size = New System.Drawing.Size(57, 13)
        Me.CiaLabel.TabIndex = 21
        Me.CiaLabel.Text = "Compañia:"
        '
        'VigenciaLabel
        '
        Me.VigenciaLabel.AutoSize = True
        Me.VigenciaLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VigenciaLabel.Location = New System.Drawing.Point(71, 173)
        Me.VigenciaLabel.Name = "VigenciaLabel"
        Me.VigenciaLabel.Size = New System.Drawing.Size(44, 13)
        Me.VigenciaLabel.TabIndex = 20
        Me.VigenciaLabel.Text = "Validez:"
        '
        'NombreLabel
        '
        Me.NombreLabel.AutoSize = True
        Me.NombreLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NombreLabel.Location = New System.Drawing.Point(71, 114)
        Me.NombreLabel.Name = "NombreLabel"
        Me.NombreLabel.Size = New System.Drawing.Size(86, 13)
        Me.NombreLabel.TabIndex = 19
        Me.NombreLabel.Text = "Certificado de"
        '
        'ReadCertificateButton
        '
        Me.ReadCertificateButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReadCertificateButton.Image = Global.Zaltetro.FacturaEnLinea.CertificateTool.My.Resources.Resources.glasses
        Me.ReadCertificateButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ReadCertificateButton.Location = New System.Drawing.Point(281, 36)
        Me.ReadCertificateButton.Name = "ReadCertificateButton"
        Me.ReadCertificateButton.Size = New System.Drawing.Size(111, 23)
        Me.ReadCertificateButton.TabIndex = 10
        Me.ReadCertificateButton.Text = "     Leer Certificado"
        Me.ReadCertificateButton.UseVisualStyleBackColor = True
        '
        'pb_tiempo
        '
        Me.pb_tiempo.Location = New System.Drawing.Point(34, 246)
        Me.pb_tiempo.Name = "pb_tiempo"
        Me.pb_tiempo.Size = New System.Drawing.Size(163, 23)
        Me.pb_tiempo.TabIndex = 21
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(31, 272)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(98, 13)
        Me.Label1.TabIndex = 22
        Me.Label1.Text = "Tiempo de espera :"
        '
        'timer_firma
        '
        Me.timer_firma.Interval = 1000
        '
        'lb_time
        '
        Me.lb_time.AutoSize = True
        Me.lb_time.Location = New System.Drawing.Point(135, 272)
        Me.lb_time.Name = "lb_time"
        Me.lb_time.Size = New System.Drawing.Size(62, 13)
        Me.lb_time.TabIndex = 23
        Me.lb_time.Text = "0 segundos"
        Me.lb_time.Visible = False
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.VersionLabel, Me.LoadingLabel})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 305)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(460, 22)
        Me.StatusStrip1.TabIndex = 24
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'VersionLabel
        '
        Me.VersionLabel.Name = "VersionLabel"
        Me.VersionLabel.Size = New System.Drawing.Size(0, 17)
        '
        'LoadingLabel
        '
        Me.LoadingLabel.ForeColor = System.Drawing.Color.Blue
        Me.LoadingLabel.Name = "LoadingLabel"
        Me.LoadingLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LoadingLabel.Size = New System.Drawing.Size(414, 17)
        Me.LoadingLabel.Spring = True
        Me.LoadingLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'eFirma
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(460, 327)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.lb_time)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pb_tiempo)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.SignDataButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "eFirma"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "eFirma"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SignDataButton As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents SUBJECTText As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents IDText As System.Windows.Forms.TextBox
    Friend WithEvents ReadCertificateButton As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CiaLabel As System.Windows.Forms.Label
    Friend WithEvents VigenciaLabel As System.Windows.Forms.Label
    Friend WithEvents NombreLabel As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents pb_tiempo As System.Windows.Forms.ProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents timer_firma As System.Windows.Forms.Timer
    Friend WithEvents lb_time As System.Windows.Forms.Label
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents VersionLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents LoadingLabel As System.Windows.Forms.ToolStripStatusLabel

End Class
