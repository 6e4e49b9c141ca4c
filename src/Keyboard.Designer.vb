<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Keyboard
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Keyboard))
        Me.btnP = New System.Windows.Forms.Button()
        Me.btnO = New System.Windows.Forms.Button()
        Me.btnI = New System.Windows.Forms.Button()
        Me.btnU = New System.Windows.Forms.Button()
        Me.btnY = New System.Windows.Forms.Button()
        Me.btnT = New System.Windows.Forms.Button()
        Me.btnR = New System.Windows.Forms.Button()
        Me.btnE = New System.Windows.Forms.Button()
        Me.btnW = New System.Windows.Forms.Button()
        Me.btnQ = New System.Windows.Forms.Button()
        Me.btnL = New System.Windows.Forms.Button()
        Me.btnG = New System.Windows.Forms.Button()
        Me.btnK = New System.Windows.Forms.Button()
        Me.btnF = New System.Windows.Forms.Button()
        Me.btnJ = New System.Windows.Forms.Button()
        Me.btnD = New System.Windows.Forms.Button()
        Me.btnS = New System.Windows.Forms.Button()
        Me.btnH = New System.Windows.Forms.Button()
        Me.btnA = New System.Windows.Forms.Button()
        Me.b = New System.Windows.Forms.Button()
        Me.btnV = New System.Windows.Forms.Button()
        Me.btnM = New System.Windows.Forms.Button()
        Me.btnC = New System.Windows.Forms.Button()
        Me.btnX = New System.Windows.Forms.Button()
        Me.btnN = New System.Windows.Forms.Button()
        Me.btnZ = New System.Windows.Forms.Button()
        Me.btnSpaceBar = New System.Windows.Forms.Button()
        Me.btn0 = New System.Windows.Forms.Button()
        Me.btn9 = New System.Windows.Forms.Button()
        Me.btn5 = New System.Windows.Forms.Button()
        Me.btn8 = New System.Windows.Forms.Button()
        Me.btn4 = New System.Windows.Forms.Button()
        Me.btn7 = New System.Windows.Forms.Button()
        Me.btn3 = New System.Windows.Forms.Button()
        Me.btn2 = New System.Windows.Forms.Button()
        Me.btn6 = New System.Windows.Forms.Button()
        Me.btn1 = New System.Windows.Forms.Button()
        Me.btnBackSpace = New System.Windows.Forms.Button()
        Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.btnCapsLock = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOkay = New System.Windows.Forms.Button()
        Me.gbLetters = New System.Windows.Forms.GroupBox()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.tbInput = New System.Windows.Forms.TextBox()
        Me.gbLetters.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnP
        '
        resources.ApplyResources(Me.btnP, "btnP")
        Me.btnP.Name = "btnP"
        Me.btnP.UseVisualStyleBackColor = True
        '
        'btnO
        '
        resources.ApplyResources(Me.btnO, "btnO")
        Me.btnO.Name = "btnO"
        Me.btnO.UseVisualStyleBackColor = True
        '
        'btnI
        '
        resources.ApplyResources(Me.btnI, "btnI")
        Me.btnI.Name = "btnI"
        Me.btnI.UseVisualStyleBackColor = True
        '
        'btnU
        '
        resources.ApplyResources(Me.btnU, "btnU")
        Me.btnU.Name = "btnU"
        Me.btnU.UseVisualStyleBackColor = True
        '
        'btnY
        '
        resources.ApplyResources(Me.btnY, "btnY")
        Me.btnY.Name = "btnY"
        Me.btnY.UseVisualStyleBackColor = True
        '
        'btnT
        '
        resources.ApplyResources(Me.btnT, "btnT")
        Me.btnT.Name = "btnT"
        Me.btnT.UseVisualStyleBackColor = True
        '
        'btnR
        '
        resources.ApplyResources(Me.btnR, "btnR")
        Me.btnR.Name = "btnR"
        Me.btnR.UseVisualStyleBackColor = True
        '
        'btnE
        '
        resources.ApplyResources(Me.btnE, "btnE")
        Me.btnE.Name = "btnE"
        Me.btnE.UseVisualStyleBackColor = True
        '
        'btnW
        '
        resources.ApplyResources(Me.btnW, "btnW")
        Me.btnW.Name = "btnW"
        Me.btnW.UseVisualStyleBackColor = True
        '
        'btnQ
        '
        resources.ApplyResources(Me.btnQ, "btnQ")
        Me.btnQ.Name = "btnQ"
        Me.btnQ.UseVisualStyleBackColor = True
        '
        'btnL
        '
        resources.ApplyResources(Me.btnL, "btnL")
        Me.btnL.Name = "btnL"
        Me.btnL.UseVisualStyleBackColor = True
        '
        'btnG
        '
        resources.ApplyResources(Me.btnG, "btnG")
        Me.btnG.Name = "btnG"
        Me.btnG.UseVisualStyleBackColor = True
        '
        'btnK
        '
        resources.ApplyResources(Me.btnK, "btnK")
        Me.btnK.Name = "btnK"
        Me.btnK.UseVisualStyleBackColor = True
        '
        'btnF
        '
        resources.ApplyResources(Me.btnF, "btnF")
        Me.btnF.Name = "btnF"
        Me.btnF.UseVisualStyleBackColor = True
        '
        'btnJ
        '
        resources.ApplyResources(Me.btnJ, "btnJ")
        Me.btnJ.Name = "btnJ"
        Me.btnJ.UseVisualStyleBackColor = True
        '
        'btnD
        '
        resources.ApplyResources(Me.btnD, "btnD")
        Me.btnD.Name = "btnD"
        Me.btnD.UseVisualStyleBackColor = True
        '
        'btnS
        '
        resources.ApplyResources(Me.btnS, "btnS")
        Me.btnS.Name = "btnS"
        Me.btnS.UseVisualStyleBackColor = True
        '
        'btnH
        '
        resources.ApplyResources(Me.btnH, "btnH")
        Me.btnH.Name = "btnH"
        Me.btnH.UseVisualStyleBackColor = True
        '
        'btnA
        '
        resources.ApplyResources(Me.btnA, "btnA")
        Me.btnA.Name = "btnA"
        Me.btnA.UseVisualStyleBackColor = True
        '
        'b
        '
        resources.ApplyResources(Me.b, "b")
        Me.b.Name = "b"
        Me.b.UseVisualStyleBackColor = True
        '
        'btnV
        '
        resources.ApplyResources(Me.btnV, "btnV")
        Me.btnV.Name = "btnV"
        Me.btnV.UseVisualStyleBackColor = True
        '
        'btnM
        '
        resources.ApplyResources(Me.btnM, "btnM")
        Me.btnM.Name = "btnM"
        Me.btnM.UseVisualStyleBackColor = True
        '
        'btnC
        '
        resources.ApplyResources(Me.btnC, "btnC")
        Me.btnC.Name = "btnC"
        Me.btnC.UseVisualStyleBackColor = True
        '
        'btnX
        '
        resources.ApplyResources(Me.btnX, "btnX")
        Me.btnX.Name = "btnX"
        Me.btnX.UseVisualStyleBackColor = True
        '
        'btnN
        '
        resources.ApplyResources(Me.btnN, "btnN")
        Me.btnN.Name = "btnN"
        Me.btnN.UseVisualStyleBackColor = True
        '
        'btnZ
        '
        resources.ApplyResources(Me.btnZ, "btnZ")
        Me.btnZ.Name = "btnZ"
        Me.btnZ.UseVisualStyleBackColor = True
        '
        'btnSpaceBar
        '
        resources.ApplyResources(Me.btnSpaceBar, "btnSpaceBar")
        Me.btnSpaceBar.Name = "btnSpaceBar"
        Me.btnSpaceBar.UseVisualStyleBackColor = True
        '
        'btn0
        '
        resources.ApplyResources(Me.btn0, "btn0")
        Me.btn0.Name = "btn0"
        Me.btn0.Tag = ")"
        Me.btn0.UseVisualStyleBackColor = True
        '
        'btn9
        '
        resources.ApplyResources(Me.btn9, "btn9")
        Me.btn9.Name = "btn9"
        Me.btn9.Tag = "("
        Me.btn9.UseVisualStyleBackColor = True
        '
        'btn5
        '
        resources.ApplyResources(Me.btn5, "btn5")
        Me.btn5.Name = "btn5"
        Me.btn5.Tag = "%"
        Me.btn5.UseVisualStyleBackColor = True
        '
        'btn8
        '
        resources.ApplyResources(Me.btn8, "btn8")
        Me.btn8.Name = "btn8"
        Me.btn8.Tag = "*"
        Me.btn8.UseVisualStyleBackColor = True
        '
        'btn4
        '
        resources.ApplyResources(Me.btn4, "btn4")
        Me.btn4.Name = "btn4"
        Me.btn4.Tag = "$"
        Me.btn4.UseVisualStyleBackColor = True
        '
        'btn7
        '
        resources.ApplyResources(Me.btn7, "btn7")
        Me.btn7.Name = "btn7"
        Me.btn7.Tag = "&"
        Me.btn7.UseVisualStyleBackColor = True
        '
        'btn3
        '
        resources.ApplyResources(Me.btn3, "btn3")
        Me.btn3.Name = "btn3"
        Me.btn3.Tag = "#"
        Me.btn3.UseVisualStyleBackColor = True
        '
        'btn2
        '
        resources.ApplyResources(Me.btn2, "btn2")
        Me.btn2.Name = "btn2"
        Me.btn2.Tag = "@"
        Me.btn2.UseVisualStyleBackColor = True
        '
        'btn6
        '
        resources.ApplyResources(Me.btn6, "btn6")
        Me.btn6.Name = "btn6"
        Me.btn6.Tag = "^"
        Me.btn6.UseVisualStyleBackColor = True
        '
        'btn1
        '
        resources.ApplyResources(Me.btn1, "btn1")
        Me.btn1.Name = "btn1"
        Me.btn1.Tag = "!"
        Me.btn1.UseVisualStyleBackColor = True
        '
        'btnBackSpace
        '
        resources.ApplyResources(Me.btnBackSpace, "btnBackSpace")
        Me.btnBackSpace.ImageList = Me.ImageList
        Me.btnBackSpace.Name = "btnBackSpace"
        Me.btnBackSpace.UseVisualStyleBackColor = True
        '
        'ImageList
        '
        Me.ImageList.ImageStream = CType(resources.GetObject("ImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList.Images.SetKeyName(0, "arrow_up_48.png")
        Me.ImageList.Images.SetKeyName(1, "arrow_left_48.png")
        Me.ImageList.Images.SetKeyName(2, "accepted_48.png")
        Me.ImageList.Images.SetKeyName(3, "cancel_48.png")
        '
        'btnCapsLock
        '
        resources.ApplyResources(Me.btnCapsLock, "btnCapsLock")
        Me.btnCapsLock.ImageList = Me.ImageList
        Me.btnCapsLock.Name = "btnCapsLock"
        Me.btnCapsLock.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.ImageList = Me.ImageList
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOkay
        '
        resources.ApplyResources(Me.btnOkay, "btnOkay")
        Me.btnOkay.ImageList = Me.ImageList
        Me.btnOkay.Name = "btnOkay"
        Me.btnOkay.UseVisualStyleBackColor = True
        '
        'gbLetters
        '
        Me.gbLetters.Controls.Add(Me.btn1)
        Me.gbLetters.Controls.Add(Me.btnZ)
        Me.gbLetters.Controls.Add(Me.btnP)
        Me.gbLetters.Controls.Add(Me.btnA)
        Me.gbLetters.Controls.Add(Me.btnCapsLock)
        Me.gbLetters.Controls.Add(Me.btnBackSpace)
        Me.gbLetters.Controls.Add(Me.btnSpaceBar)
        Me.gbLetters.Controls.Add(Me.btnO)
        Me.gbLetters.Controls.Add(Me.btnN)
        Me.gbLetters.Controls.Add(Me.Button5)
        Me.gbLetters.Controls.Add(Me.Button3)
        Me.gbLetters.Controls.Add(Me.Button4)
        Me.gbLetters.Controls.Add(Me.Button2)
        Me.gbLetters.Controls.Add(Me.Button1)
        Me.gbLetters.Controls.Add(Me.Button6)
        Me.gbLetters.Controls.Add(Me.Button8)
        Me.gbLetters.Controls.Add(Me.Button7)
        Me.gbLetters.Controls.Add(Me.btn0)
        Me.gbLetters.Controls.Add(Me.btnQ)
        Me.gbLetters.Controls.Add(Me.btnL)
        Me.gbLetters.Controls.Add(Me.btnH)
        Me.gbLetters.Controls.Add(Me.btnX)
        Me.gbLetters.Controls.Add(Me.btn9)
        Me.gbLetters.Controls.Add(Me.btn6)
        Me.gbLetters.Controls.Add(Me.btnT)
        Me.gbLetters.Controls.Add(Me.btnY)
        Me.gbLetters.Controls.Add(Me.btn5)
        Me.gbLetters.Controls.Add(Me.btnS)
        Me.gbLetters.Controls.Add(Me.btnG)
        Me.gbLetters.Controls.Add(Me.btnC)
        Me.gbLetters.Controls.Add(Me.btnI)
        Me.gbLetters.Controls.Add(Me.btn2)
        Me.gbLetters.Controls.Add(Me.btn8)
        Me.gbLetters.Controls.Add(Me.btnW)
        Me.gbLetters.Controls.Add(Me.b)
        Me.gbLetters.Controls.Add(Me.btnD)
        Me.gbLetters.Controls.Add(Me.btnK)
        Me.gbLetters.Controls.Add(Me.btnR)
        Me.gbLetters.Controls.Add(Me.btnM)
        Me.gbLetters.Controls.Add(Me.btn4)
        Me.gbLetters.Controls.Add(Me.btn3)
        Me.gbLetters.Controls.Add(Me.btnF)
        Me.gbLetters.Controls.Add(Me.btnE)
        Me.gbLetters.Controls.Add(Me.btnU)
        Me.gbLetters.Controls.Add(Me.btnJ)
        Me.gbLetters.Controls.Add(Me.btn7)
        Me.gbLetters.Controls.Add(Me.btnV)
        resources.ApplyResources(Me.gbLetters, "gbLetters")
        Me.gbLetters.Name = "gbLetters"
        Me.gbLetters.TabStop = False
        '
        'Button5
        '
        resources.ApplyResources(Me.Button5, "Button5")
        Me.Button5.Name = "Button5"
        Me.Button5.Tag = """"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button3
        '
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Name = "Button3"
        Me.Button3.Tag = "?"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        resources.ApplyResources(Me.Button4, "Button4")
        Me.Button4.Name = "Button4"
        Me.Button4.Tag = ":"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Name = "Button2"
        Me.Button2.Tag = ">"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.Button1.Tag = "<"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button6
        '
        resources.ApplyResources(Me.Button6, "Button6")
        Me.Button6.ImageList = Me.ImageList
        Me.Button6.Name = "Button6"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Button8
        '
        resources.ApplyResources(Me.Button8, "Button8")
        Me.Button8.Name = "Button8"
        Me.Button8.Tag = "_"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'Button7
        '
        resources.ApplyResources(Me.Button7, "Button7")
        Me.Button7.Name = "Button7"
        Me.Button7.Tag = "+"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'tbInput
        '
        resources.ApplyResources(Me.tbInput, "tbInput")
        Me.tbInput.Name = "tbInput"
        '
        'Keyboard
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ControlBox = False
        Me.Controls.Add(Me.tbInput)
        Me.Controls.Add(Me.gbLetters)
        Me.Controls.Add(Me.btnOkay)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Keyboard"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.TopMost = True
        Me.gbLetters.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnP As System.Windows.Forms.Button
    Friend WithEvents btnO As System.Windows.Forms.Button
    Friend WithEvents btnI As System.Windows.Forms.Button
    Friend WithEvents btnU As System.Windows.Forms.Button
    Friend WithEvents btnY As System.Windows.Forms.Button
    Friend WithEvents btnT As System.Windows.Forms.Button
    Friend WithEvents btnR As System.Windows.Forms.Button
    Friend WithEvents btnE As System.Windows.Forms.Button
    Friend WithEvents btnW As System.Windows.Forms.Button
    Friend WithEvents btnQ As System.Windows.Forms.Button
    Friend WithEvents btnL As System.Windows.Forms.Button
    Friend WithEvents btnG As System.Windows.Forms.Button
    Friend WithEvents btnK As System.Windows.Forms.Button
    Friend WithEvents btnF As System.Windows.Forms.Button
    Friend WithEvents btnJ As System.Windows.Forms.Button
    Friend WithEvents btnD As System.Windows.Forms.Button
    Friend WithEvents btnS As System.Windows.Forms.Button
    Friend WithEvents btnH As System.Windows.Forms.Button
    Friend WithEvents btnA As System.Windows.Forms.Button
    Friend WithEvents b As System.Windows.Forms.Button
    Friend WithEvents btnV As System.Windows.Forms.Button
    Friend WithEvents btnM As System.Windows.Forms.Button
    Friend WithEvents btnC As System.Windows.Forms.Button
    Friend WithEvents btnX As System.Windows.Forms.Button
    Friend WithEvents btnN As System.Windows.Forms.Button
    Friend WithEvents btnZ As System.Windows.Forms.Button
    Friend WithEvents btnSpaceBar As System.Windows.Forms.Button
    Friend WithEvents btn0 As System.Windows.Forms.Button
    Friend WithEvents btn9 As System.Windows.Forms.Button
    Friend WithEvents btn5 As System.Windows.Forms.Button
    Friend WithEvents btn8 As System.Windows.Forms.Button
    Friend WithEvents btn4 As System.Windows.Forms.Button
    Friend WithEvents btn7 As System.Windows.Forms.Button
    Friend WithEvents btn3 As System.Windows.Forms.Button
    Friend WithEvents btn2 As System.Windows.Forms.Button
    Friend WithEvents btn6 As System.Windows.Forms.Button
    Friend WithEvents btn1 As System.Windows.Forms.Button
    Friend WithEvents btnBackSpace As System.Windows.Forms.Button
    Friend WithEvents btnCapsLock As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOkay As System.Windows.Forms.Button
    Friend WithEvents gbLetters As System.Windows.Forms.GroupBox
    Friend WithEvents tbInput As System.Windows.Forms.TextBox
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents ImageList As System.Windows.Forms.ImageList

End Class
