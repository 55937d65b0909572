<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.tmr_WorkingLoop = New System.Windows.Forms.Timer(Me.components)
        Me.tmr_Start = New System.Windows.Forms.Timer(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lbl_Dir = New System.Windows.Forms.Label()
        Me.lbl_DrvValue = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.cb_IO = New System.Windows.Forms.CheckBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(2, 1)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox1.Size = New System.Drawing.Size(403, 211)
        Me.TextBox1.TabIndex = 3
        '
        'tmr_WorkingLoop
        '
        Me.tmr_WorkingLoop.Interval = 1
        '
        'tmr_Start
        '
        Me.tmr_Start.Interval = 1500
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.Label1.Location = New System.Drawing.Point(417, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 20)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "DRIVE"
        '
        'lbl_Dir
        '
        Me.lbl_Dir.AutoSize = True
        Me.lbl_Dir.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lbl_Dir.ForeColor = System.Drawing.Color.Blue
        Me.lbl_Dir.Location = New System.Drawing.Point(428, 31)
        Me.lbl_Dir.Name = "lbl_Dir"
        Me.lbl_Dir.Size = New System.Drawing.Size(40, 17)
        Me.lbl_Dir.TabIndex = 5
        Me.lbl_Dir.Text = "NEU"
        '
        'lbl_DrvValue
        '
        Me.lbl_DrvValue.AutoSize = True
        Me.lbl_DrvValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lbl_DrvValue.Location = New System.Drawing.Point(425, 51)
        Me.lbl_DrvValue.Name = "lbl_DrvValue"
        Me.lbl_DrvValue.Size = New System.Drawing.Size(48, 17)
        Me.lbl_DrvValue.TabIndex = 6
        Me.lbl_DrvValue.Text = "000%"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(407, 112)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(88, 100)
        Me.PictureBox1.TabIndex = 7
        Me.PictureBox1.TabStop = False
        '
        'cb_IO
        '
        Me.cb_IO.AutoSize = True
        Me.cb_IO.Location = New System.Drawing.Point(418, 82)
        Me.cb_IO.Name = "cb_IO"
        Me.cb_IO.Size = New System.Drawing.Size(67, 17)
        Me.cb_IO.TabIndex = 8
        Me.cb_IO.Text = "Show IO"
        Me.cb_IO.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(497, 214)
        Me.Controls.Add(Me.cb_IO)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.lbl_DrvValue)
        Me.Controls.Add(Me.lbl_Dir)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextBox1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DalnoLia - DC motor tester"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents tmr_WorkingLoop As System.Windows.Forms.Timer
    Friend WithEvents tmr_Start As System.Windows.Forms.Timer
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lbl_Dir As System.Windows.Forms.Label
    Friend WithEvents lbl_DrvValue As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents cb_IO As System.Windows.Forms.CheckBox

End Class
