<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTrackingAdjustment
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTrackingAdjustment))
        Me.HScrollTrackingSpeed = New System.Windows.Forms.HScrollBar()
        Me.butOK = New System.Windows.Forms.Button()
        Me.butCancel = New System.Windows.Forms.Button()
        Me.txtTrackingSpeedFactor = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'HScrollTrackingSpeed
        '
        Me.HScrollTrackingSpeed.Location = New System.Drawing.Point(9, 34)
        Me.HScrollTrackingSpeed.Maximum = 200
        Me.HScrollTrackingSpeed.Name = "HScrollTrackingSpeed"
        Me.HScrollTrackingSpeed.Size = New System.Drawing.Size(260, 26)
        Me.HScrollTrackingSpeed.TabIndex = 0
        Me.HScrollTrackingSpeed.Value = 100
        '
        'butOK
        '
        Me.butOK.Location = New System.Drawing.Point(121, 81)
        Me.butOK.Name = "butOK"
        Me.butOK.Size = New System.Drawing.Size(75, 23)
        Me.butOK.TabIndex = 1
        Me.butOK.Text = "OK"
        Me.butOK.UseVisualStyleBackColor = True
        '
        'butCancel
        '
        Me.butCancel.Location = New System.Drawing.Point(202, 81)
        Me.butCancel.Name = "butCancel"
        Me.butCancel.Size = New System.Drawing.Size(75, 23)
        Me.butCancel.TabIndex = 2
        Me.butCancel.Text = "Cancel"
        Me.butCancel.UseVisualStyleBackColor = True
        '
        'txtTrackingSpeedFactor
        '
        Me.txtTrackingSpeedFactor.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.txtTrackingSpeedFactor.Location = New System.Drawing.Point(110, 11)
        Me.txtTrackingSpeedFactor.Name = "txtTrackingSpeedFactor"
        Me.txtTrackingSpeedFactor.Size = New System.Drawing.Size(61, 20)
        Me.txtTrackingSpeedFactor.TabIndex = 3
        '
        'frmTrackingAdjustment
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(278, 116)
        Me.Controls.Add(Me.txtTrackingSpeedFactor)
        Me.Controls.Add(Me.butCancel)
        Me.Controls.Add(Me.butOK)
        Me.Controls.Add(Me.HScrollTrackingSpeed)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmTrackingAdjustment"
        Me.Text = "Tracking Speed Adjustment"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents HScrollTrackingSpeed As System.Windows.Forms.HScrollBar
    Friend WithEvents butOK As System.Windows.Forms.Button
    Friend WithEvents butCancel As System.Windows.Forms.Button
    Friend WithEvents txtTrackingSpeedFactor As System.Windows.Forms.TextBox
End Class
