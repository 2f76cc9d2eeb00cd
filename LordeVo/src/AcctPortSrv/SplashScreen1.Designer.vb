Namespace AcctPortSrv
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SplashScreen1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SplashLogo = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.GreenCheckmark = New System.Windows.Forms.Label()
        Me.FailX = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GreenCheck4 = New System.Windows.Forms.Label()
        Me.FailCheck4 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        CType(Me.SplashLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SplashLogo
        '
        Me.SplashLogo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.SplashLogo.Location = New System.Drawing.Point(20, 15)
        Me.SplashLogo.Name = "SplashLogo"
        Me.SplashLogo.Size = New System.Drawing.Size(440, 120)
        Me.SplashLogo.TabIndex = 0
        Me.SplashLogo.TabStop = False
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(20, 148)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(440, 20)
        Me.Label1.TabIndex = 1
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(20, 172)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(440, 16)
        Me.ProgressBar1.TabIndex = 2
        '
        'GreenCheckmark
        '
        Me.GreenCheckmark.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GreenCheckmark.ForeColor = System.Drawing.Color.Green
        Me.GreenCheckmark.Location = New System.Drawing.Point(20, 202)
        Me.GreenCheckmark.Name = "GreenCheckmark"
        Me.GreenCheckmark.Size = New System.Drawing.Size(22, 22)
        Me.GreenCheckmark.TabIndex = 3
        Me.GreenCheckmark.Text = "✔"
        Me.GreenCheckmark.Visible = False
        '
        'FailX
        '
        Me.FailX.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FailX.ForeColor = System.Drawing.Color.Red
        Me.FailX.Location = New System.Drawing.Point(20, 202)
        Me.FailX.Name = "FailX"
        Me.FailX.Size = New System.Drawing.Size(22, 22)
        Me.FailX.TabIndex = 4
        Me.FailX.Text = "✖"
        Me.FailX.Visible = False
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(44, 204)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(416, 20)
        Me.Label2.TabIndex = 5
        '
        'GreenCheck4
        '
        Me.GreenCheck4.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GreenCheck4.ForeColor = System.Drawing.Color.Green
        Me.GreenCheck4.Location = New System.Drawing.Point(20, 230)
        Me.GreenCheck4.Name = "GreenCheck4"
        Me.GreenCheck4.Size = New System.Drawing.Size(22, 22)
        Me.GreenCheck4.TabIndex = 6
        Me.GreenCheck4.Text = "✔"
        Me.GreenCheck4.Visible = False
        '
        'FailCheck4
        '
        Me.FailCheck4.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FailCheck4.ForeColor = System.Drawing.Color.Red
        Me.FailCheck4.Location = New System.Drawing.Point(20, 230)
        Me.FailCheck4.Name = "FailCheck4"
        Me.FailCheck4.Size = New System.Drawing.Size(22, 22)
        Me.FailCheck4.TabIndex = 7
        Me.FailCheck4.Text = "✖"
        Me.FailCheck4.Visible = False
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(44, 232)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(416, 20)
        Me.Label4.TabIndex = 8
        '
        'SplashScreen1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(480, 270)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.FailCheck4)
        Me.Controls.Add(Me.GreenCheck4)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.FailX)
        Me.Controls.Add(Me.GreenCheckmark)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.SplashLogo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SplashScreen1"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.SplashLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplashLogo As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents GreenCheckmark As System.Windows.Forms.Label
    Friend WithEvents FailX As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GreenCheck4 As System.Windows.Forms.Label
    Friend WithEvents FailCheck4 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label

End Class
End Namespace
