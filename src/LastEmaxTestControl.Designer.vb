<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LastEmaxTestControl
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
        Me.lastEmaxBT = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lastEmaxBT
        '
        Me.lastEmaxBT.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lastEmaxBT.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lastEmaxBT.Location = New System.Drawing.Point(0, 0)
        Me.lastEmaxBT.Name = "lastEmaxBT"
        Me.lastEmaxBT.Size = New System.Drawing.Size(165, 72)
        Me.lastEmaxBT.TabIndex = 0
        Me.lastEmaxBT.Text = "No EMAX Tests Recorded"
        Me.lastEmaxBT.UseVisualStyleBackColor = True
        '
        'LastEmaxTestControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lastEmaxBT)
        Me.Name = "LastEmaxTestControl"
        Me.Size = New System.Drawing.Size(165, 72)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lastEmaxBT As Button
End Class
