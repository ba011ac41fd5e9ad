<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.print = New System.Windows.Forms.Button
        Me.save = New System.Windows.Forms.Button
        Me.refresh = New System.Windows.Forms.Button
        Me.reset = New System.Windows.Forms.Button
        Me.label5 = New System.Windows.Forms.Label
        Me.label4 = New System.Windows.Forms.Label
        Me.moduleWidth = New System.Windows.Forms.TextBox
        Me.label3 = New System.Windows.Forms.Label
        Me.moduleHeight = New System.Windows.Forms.TextBox
        Me.label2 = New System.Windows.Forms.Label
        Me.dataToEncode = New System.Windows.Forms.TextBox
        Me.label1 = New System.Windows.Forms.Label
        Me.CodeEAN1 = New VelreRix.Forms_Control_EAN.CodeEAN
        Me.label7 = New System.Windows.Forms.Label
        Me.label6 = New System.Windows.Forms.Label
        Me.priceText = New System.Windows.Forms.TextBox
        Me.addon = New System.Windows.Forms.TextBox
        Me.safeMode = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'print
        '
        Me.print.Location = New System.Drawing.Point(13, 346)
        Me.print.Name = "print"
        Me.print.Size = New System.Drawing.Size(75, 23)
        Me.print.TabIndex = 1
        Me.print.Text = "Print..."
        Me.print.UseVisualStyleBackColor = True
        '
        'save
        '
        Me.save.Location = New System.Drawing.Point(94, 346)
        Me.save.Name = "save"
        Me.save.Size = New System.Drawing.Size(75, 23)
        Me.save.TabIndex = 2
        Me.save.Text = "Save..."
        Me.save.UseVisualStyleBackColor = True
        '
        'refresh
        '
        Me.refresh.Location = New System.Drawing.Point(426, 346)
        Me.refresh.Name = "refresh"
        Me.refresh.Size = New System.Drawing.Size(75, 23)
        Me.refresh.TabIndex = 3
        Me.refresh.Text = "Refresh"
        Me.refresh.UseVisualStyleBackColor = True
        '
        'reset
        '
        Me.reset.Location = New System.Drawing.Point(345, 346)
        Me.reset.Name = "reset"
        Me.reset.Size = New System.Drawing.Size(75, 23)
        Me.reset.TabIndex = 4
        Me.reset.Text = "Reset"
        Me.reset.UseVisualStyleBackColor = True
        '
        'label5
        '
        Me.label5.AutoSize = True
        Me.label5.Location = New System.Drawing.Point(328, 272)
        Me.label5.Name = "label5"
        Me.label5.Size = New System.Drawing.Size(23, 13)
        Me.label5.TabIndex = 20
        Me.label5.Text = "mm"
        '
        'label4
        '
        Me.label4.AutoSize = True
        Me.label4.Location = New System.Drawing.Point(328, 233)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(23, 13)
        Me.label4.TabIndex = 19
        Me.label4.Text = "mm"
        '
        'moduleWidth
        '
        Me.moduleWidth.Location = New System.Drawing.Point(241, 269)
        Me.moduleWidth.Name = "moduleWidth"
        Me.moduleWidth.Size = New System.Drawing.Size(78, 20)
        Me.moduleWidth.TabIndex = 18
        '
        'label3
        '
        Me.label3.AutoSize = True
        Me.label3.Location = New System.Drawing.Point(238, 253)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(70, 13)
        Me.label3.TabIndex = 17
        Me.label3.Text = "Module width"
        '
        'moduleHeight
        '
        Me.moduleHeight.Location = New System.Drawing.Point(241, 230)
        Me.moduleHeight.Name = "moduleHeight"
        Me.moduleHeight.Size = New System.Drawing.Size(78, 20)
        Me.moduleHeight.TabIndex = 16
        '
        'label2
        '
        Me.label2.AutoSize = True
        Me.label2.Location = New System.Drawing.Point(238, 214)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(74, 13)
        Me.label2.TabIndex = 15
        Me.label2.Text = "Module height"
        '
        'dataToEncode
        '
        Me.dataToEncode.Location = New System.Drawing.Point(12, 230)
        Me.dataToEncode.Name = "dataToEncode"
        Me.dataToEncode.Size = New System.Drawing.Size(215, 20)
        Me.dataToEncode.TabIndex = 14
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Location = New System.Drawing.Point(9, 214)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(81, 13)
        Me.label1.TabIndex = 13
        Me.label1.Text = "Data to encode"
        '
        'CodeEAN1
        '
        Me.CodeEAN1.Location = New System.Drawing.Point(13, 13)
        Me.CodeEAN1.marginX = CType(5, Single)
        Me.CodeEAN1.marginY = CType(5, Single)
        Me.CodeEAN1.moduleHeight = CType(26, Single)
        Me.CodeEAN1.Name = "CodeEAN1"
        Me.CodeEAN1.Size = New System.Drawing.Size(488, 198)
        Me.CodeEAN1.TabIndex = 21
        '
        'label7
        '
        Me.label7.AutoSize = True
        Me.label7.Location = New System.Drawing.Point(12, 292)
        Me.label7.Name = "label7"
        Me.label7.Size = New System.Drawing.Size(48, 13)
        Me.label7.TabIndex = 29
        Me.label7.Text = "Pricetext"
        '
        'label6
        '
        Me.label6.AutoSize = True
        Me.label6.Location = New System.Drawing.Point(12, 253)
        Me.label6.Name = "label6"
        Me.label6.Size = New System.Drawing.Size(38, 13)
        Me.label6.TabIndex = 28
        Me.label6.Text = "Addon"
        '
        'priceText
        '
        Me.priceText.Location = New System.Drawing.Point(12, 308)
        Me.priceText.Name = "priceText"
        Me.priceText.Size = New System.Drawing.Size(215, 20)
        Me.priceText.TabIndex = 27
        '
        'addon
        '
        Me.addon.Location = New System.Drawing.Point(12, 269)
        Me.addon.Name = "addon"
        Me.addon.Size = New System.Drawing.Size(215, 20)
        Me.addon.TabIndex = 26
        '
        'safeMode
        '
        Me.safeMode.AutoSize = True
        Me.safeMode.Location = New System.Drawing.Point(374, 232)
        Me.safeMode.Name = "safeMode"
        Me.safeMode.Size = New System.Drawing.Size(73, 17)
        Me.safeMode.TabIndex = 25
        Me.safeMode.Text = "safeMode"
        Me.safeMode.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(513, 381)
        Me.Controls.Add(Me.label7)
        Me.Controls.Add(Me.label6)
        Me.Controls.Add(Me.priceText)
        Me.Controls.Add(Me.addon)
        Me.Controls.Add(Me.safeMode)
        Me.Controls.Add(Me.CodeEAN1)
        Me.Controls.Add(Me.label5)
        Me.Controls.Add(Me.label4)
        Me.Controls.Add(Me.moduleWidth)
        Me.Controls.Add(Me.label3)
        Me.Controls.Add(Me.moduleHeight)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.dataToEncode)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.reset)
        Me.Controls.Add(Me.refresh)
        Me.Controls.Add(Me.save)
        Me.Controls.Add(Me.print)
        Me.Name = "Form1"
        Me.Text = "Barcode Control Test"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents print As System.Windows.Forms.Button
    Friend WithEvents save As System.Windows.Forms.Button
    Friend WithEvents refresh As System.Windows.Forms.Button
    Friend WithEvents reset As System.Windows.Forms.Button
    Private WithEvents label5 As System.Windows.Forms.Label
    Private WithEvents label4 As System.Windows.Forms.Label
    Private WithEvents moduleWidth As System.Windows.Forms.TextBox
    Private WithEvents label3 As System.Windows.Forms.Label
    Private WithEvents moduleHeight As System.Windows.Forms.TextBox
    Private WithEvents label2 As System.Windows.Forms.Label
    Private WithEvents dataToEncode As System.Windows.Forms.TextBox
    Private WithEvents label1 As System.Windows.Forms.Label
    Friend WithEvents CodeEAN1 As VelreRix.Forms_Control_EAN.CodeEAN
    Private WithEvents label7 As System.Windows.Forms.Label
    Private WithEvents label6 As System.Windows.Forms.Label
    Private WithEvents priceText As System.Windows.Forms.TextBox
    Private WithEvents addon As System.Windows.Forms.TextBox
    Private WithEvents safeMode As System.Windows.Forms.CheckBox

End Class
