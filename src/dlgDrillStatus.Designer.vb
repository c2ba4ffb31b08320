<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgDrillStatus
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
        Me.lblDrillCount = New System.Windows.Forms.Label()
        Me.lblDrillingElms = New System.Windows.Forms.Label()
        Me.lblHolesLabel = New System.Windows.Forms.Label()
        Me.lblHoles = New System.Windows.Forms.Label()
        Me.lblAcisPart = New System.Windows.Forms.Label()
        Me.ProgressBar = New System.Windows.Forms.ProgressBar()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.tsLblStatus = New System.Windows.Forms.ToolStripLabel()
        Me.ErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.TimerAutoClose = New System.Windows.Forms.Timer(Me.components)
        Me.StatusStrip.SuspendLayout()
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblDrillCount
        '
        Me.lblDrillCount.AutoSize = True
        Me.lblDrillCount.Location = New System.Drawing.Point(12, 12)
        Me.lblDrillCount.Name = "lblDrillCount"
        Me.lblDrillCount.Size = New System.Drawing.Size(110, 13)
        Me.lblDrillCount.TabIndex = 0
        Me.lblDrillCount.Text = "Drilling parts found:"
        '
        'lblDrillingElms
        '
        Me.lblDrillingElms.AutoSize = True
        Me.lblDrillingElms.Location = New System.Drawing.Point(180, 12)
        Me.lblDrillingElms.Name = "lblDrillingElms"
        Me.lblDrillingElms.Size = New System.Drawing.Size(13, 13)
        Me.lblDrillingElms.TabIndex = 1
        Me.lblDrillingElms.Text = "0"
        '
        'lblHolesLabel
        '
        Me.lblHolesLabel.AutoSize = True
        Me.lblHolesLabel.Location = New System.Drawing.Point(12, 34)
        Me.lblHolesLabel.Name = "lblHolesLabel"
        Me.lblHolesLabel.Size = New System.Drawing.Size(80, 13)
        Me.lblHolesLabel.TabIndex = 2
        Me.lblHolesLabel.Text = "Holes created:"
        Me.lblHolesLabel.Visible = False
        '
        'lblHoles
        '
        Me.lblHoles.AutoSize = True
        Me.lblHoles.Location = New System.Drawing.Point(180, 34)
        Me.lblHoles.Name = "lblHoles"
        Me.lblHoles.Size = New System.Drawing.Size(0, 13)
        Me.lblHoles.TabIndex = 3
        '
        'lblAcisPart
        '
        Me.lblAcisPart.AutoSize = True
        Me.lblAcisPart.Location = New System.Drawing.Point(12, 56)
        Me.lblAcisPart.Name = "lblAcisPart"
        Me.lblAcisPart.Size = New System.Drawing.Size(88, 13)
        Me.lblAcisPart.TabIndex = 4
        Me.lblAcisPart.Text = "ACIS part found"
        Me.lblAcisPart.Visible = False
        '
        'ProgressBar
        '
        Me.ProgressBar.Location = New System.Drawing.Point(12, 82)
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(320, 20)
        Me.ProgressBar.TabIndex = 5
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(257, 110)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsLblStatus})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 139)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(344, 22)
        Me.StatusStrip.SizingGrip = False
        Me.StatusStrip.TabIndex = 7
        '
        'tsLblStatus
        '
        Me.tsLblStatus.Name = "tsLblStatus"
        Me.tsLblStatus.Size = New System.Drawing.Size(39, 17)
        Me.tsLblStatus.Text = "Ready"
        '
        'ErrorProvider
        '
        Me.ErrorProvider.ContainerControl = Me
        '
        'TimerAutoClose
        '
        Me.TimerAutoClose.Interval = 3000
        '
        'dlgDrillStatus
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(344, 161)
        Me.ControlBox = False
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.ProgressBar)
        Me.Controls.Add(Me.lblAcisPart)
        Me.Controls.Add(Me.lblHoles)
        Me.Controls.Add(Me.lblHolesLabel)
        Me.Controls.Add(Me.lblDrillingElms)
        Me.Controls.Add(Me.lblDrillCount)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgDrillStatus"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Drill status"
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblDrillCount As System.Windows.Forms.Label
    Friend WithEvents lblDrillingElms As System.Windows.Forms.Label
    Friend WithEvents lblHolesLabel As System.Windows.Forms.Label
    Friend WithEvents lblHoles As System.Windows.Forms.Label
    Friend WithEvents lblAcisPart As System.Windows.Forms.Label
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents tsLblStatus As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ErrorProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents TimerAutoClose As System.Windows.Forms.Timer
End Class
