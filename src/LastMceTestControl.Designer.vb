<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LastMceTestControl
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
        Me.lastMceTestBT = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lastMceTestBT
        '
        Me.lastMceTestBT.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lastMceTestBT.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lastMceTestBT.Location = New System.Drawing.Point(0, 0)
        Me.lastMceTestBT.Name = "lastMceTestBT"
        Me.lastMceTestBT.Size = New System.Drawing.Size(191, 72)
        Me.lastMceTestBT.TabIndex = 0
        Me.lastMceTestBT.Text = "No MCE Tests Recorded"
        Me.lastMceTestBT.UseVisualStyleBackColor = True
        '
        'LastMceTestControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lastMceTestBT)
        Me.Name = "LastMceTestControl"
        Me.Size = New System.Drawing.Size(191, 72)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lastMceTestBT As System.Windows.Forms.Button

End Class
