<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.RenderView = New System.Windows.Forms.PictureBox()
        Me.RefreshTimer = New System.Windows.Forms.Timer(Me.components)
        Me.LoadButton = New System.Windows.Forms.Button()
        Me.MapDialog = New System.Windows.Forms.OpenFileDialog()
        CType(Me.RenderView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RenderView
        '
        Me.RenderView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RenderView.BackColor = System.Drawing.SystemColors.ControlText
        Me.RenderView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RenderView.Location = New System.Drawing.Point(2, 1)
        Me.RenderView.Name = "RenderView"
        Me.RenderView.Size = New System.Drawing.Size(874, 763)
        Me.RenderView.TabIndex = 0
        Me.RenderView.TabStop = False
        '
        'RefreshTimer
        '
        Me.RefreshTimer.Interval = 20
        '
        'LoadButton
        '
        Me.LoadButton.Location = New System.Drawing.Point(803, 770)
        Me.LoadButton.Name = "LoadButton"
        Me.LoadButton.Size = New System.Drawing.Size(73, 22)
        Me.LoadButton.TabIndex = 1
        Me.LoadButton.Text = ""
        Me.LoadButton.UseVisualStyleBackColor = True
        '
        'MapDialog
        '
        Me.MapDialog.Filter = ""
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(878, 796)
        Me.Controls.Add(Me.LoadButton)
        Me.Controls.Add(Me.RenderView)
        Me.Name = "Form1"
        Me.Text = ""
        CType(Me.RenderView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RenderView As System.Windows.Forms.PictureBox
    Friend WithEvents RefreshTimer As System.Windows.Forms.Timer
    Friend WithEvents LoadButton As System.Windows.Forms.Button
    Friend WithEvents MapDialog As System.Windows.Forms.OpenFileDialog

End Class
