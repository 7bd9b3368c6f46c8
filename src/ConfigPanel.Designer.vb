<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConfigPanel
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.Button1 = New System.Windows.Forms.Button
        Me.pConfigOptions = New System.Windows.Forms.Panel
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Button1.Location = New System.Drawing.Point(78, 582)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(132, 24)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "Commit Changes"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'pConfigOptions
        '
        Me.pConfigOptions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pConfigOptions.AutoScroll = True
        Me.pConfigOptions.AutoSize = True
        Me.pConfigOptions.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pConfigOptions.Location = New System.Drawing.Point(3, 5)
        Me.pConfigOptions.Name = "pConfigOptions"
        Me.pConfigOptions.Size = New System.Drawing.Size(290, 571)
        Me.pConfigOptions.TabIndex = 14
        Me.pConfigOptions.Visible = False
        '
        'ConfigPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.pConfigOptions)
        Me.Name = "ConfigPanel"
        Me.Size = New System.Drawing.Size(296, 609)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents pConfigOptions As System.Windows.Forms.Panel

End Class
