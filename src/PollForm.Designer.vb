<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PollForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblHead1 As System.Windows.Forms.Label
    Friend WithEvents lblLine1 As System.Windows.Forms.Label
    Friend WithEvents lblLine2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tmrQuery As System.Windows.Forms.Timer
    Friend WithEvents cmdIcons As System.Windows.Forms.ImageList

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PollForm))
        Me.lblHead1 = New System.Windows.Forms.Label
        Me.lblLine1 = New System.Windows.Forms.Label
        Me.lblLine2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.tmrQuery = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'lblHead1
        '
        Me.lblHead1.BackColor = System.Drawing.Color.Transparent
        Me.lblHead1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHead1.Location = New System.Drawing.Point(104, 24)
        Me.lblHead1.Name = "lblHead1"
        Me.lblHead1.Size = New System.Drawing.Size(184, 18)
        Me.lblHead1.TabIndex = 9
        Me.lblHead1.Text = "lblHead1"
        '
        'lblLine1
        '
        Me.lblLine1.BackColor = System.Drawing.Color.Blue
        Me.lblLine1.Location = New System.Drawing.Point(24, 64)
        Me.lblLine1.Name = "lblLine1"
        Me.lblLine1.Size = New System.Drawing.Size(496, 4)
        Me.lblLine1.TabIndex = 10
        '
        'lblLine2
        '
        Me.lblLine2.BackColor = System.Drawing.Color.Blue
        Me.lblLine2.Location = New System.Drawing.Point(24, 136)
        Me.lblLine2.Name = "lblLine2"
        Me.lblLine2.Size = New System.Drawing.Size(496, 4)
        Me.lblLine2.TabIndex = 11
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Image = CType(resources.GetObject("Label1.Image"), System.Drawing.Image)
        Me.Label1.Location = New System.Drawing.Point(32, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(32, 32)
        Me.Label1.TabIndex = 12
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cmdIcons
        '
        Me.cmdIcons.ImageStream = CType(resources.GetObject("cmdIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.cmdIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.cmdIcons.Images.SetKeyName(0, "")
        Me.cmdIcons.Images.SetKeyName(1, "")
        Me.cmdIcons.Images.SetKeyName(2, "")
        Me.cmdIcons.Images.SetKeyName(3, "")
        Me.cmdIcons.Images.SetKeyName(4, "")
        Me.cmdIcons.Images.SetKeyName(5, "")
        '
        'tmrQuery
        '
        Me.tmrQuery.Interval = 1000
        '
        'PollForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(592, 286)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblLine2)
        Me.Controls.Add(Me.lblLine1)
        Me.Controls.Add(Me.lblHead1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPollQuery"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmPollQuery"
        Me.ResumeLayout(False)

    End Sub
End Class
