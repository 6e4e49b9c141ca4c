<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class healthLevelControl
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
        Me.btnChangeHealthLevel = New System.Windows.Forms.Button()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.SuspendLayout()
        '
        'btnChangeHealthLevel
        '
        Me.btnChangeHealthLevel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btnChangeHealthLevel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnChangeHealthLevel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnChangeHealthLevel.Location = New System.Drawing.Point(0, 0)
        Me.btnChangeHealthLevel.Name = "btnChangeHealthLevel"
        Me.btnChangeHealthLevel.Size = New System.Drawing.Size(165, 35)
        Me.btnChangeHealthLevel.TabIndex = 0
        Me.btnChangeHealthLevel.Text = "Health Unknown"
        Me.btnChangeHealthLevel.UseVisualStyleBackColor = True
        '
        'ConditionCodeControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnChangeHealthLevel)
        Me.Name = "ConditionCodeControl"
        Me.Size = New System.Drawing.Size(165, 35)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnChangeHealthLevel As Button
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
End Class
