<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmZALVITROGrid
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
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.tbDecPl = New System.Windows.Forms.NumericUpDown()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.tbTextLayer = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblTicLen = New System.Windows.Forms.Label()
        Me.tbLen = New System.Windows.Forms.TextBox()
        Me.cbDrawTics = New System.Windows.Forms.CheckBox()
        Me.cbMask = New System.Windows.Forms.CheckBox()
        Me.tbYSpacing = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tbHeight = New System.Windows.Forms.TextBox()
        Me.tbFont = New System.Windows.Forms.TextBox()
        Me.tbGridLayer = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tbXSpacing = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnSelectWindow = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cbBottom = New System.Windows.Forms.CheckBox()
        Me.cbTop = New System.Windows.Forms.CheckBox()
        Me.cbRight = New System.Windows.Forms.CheckBox()
        Me.cbLeft = New System.Windows.Forms.CheckBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.cbReplaceGrid = New System.Windows.Forms.CheckBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.tbEast = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.tbNorth = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Panel2.SuspendLayout()
        CType(Me.tbDecPl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Controls.Add(Me.tbDecPl)
        Me.Panel2.Controls.Add(Me.Label8)
        Me.Panel2.Controls.Add(Me.tbTextLayer)
        Me.Panel2.Controls.Add(Me.Label6)
        Me.Panel2.Controls.Add(Me.lblTicLen)
        Me.Panel2.Controls.Add(Me.tbLen)
        Me.Panel2.Controls.Add(Me.cbDrawTics)
        Me.Panel2.Controls.Add(Me.cbMask)
        Me.Panel2.Controls.Add(Me.tbYSpacing)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.tbHeight)
        Me.Panel2.Controls.Add(Me.tbFont)
        Me.Panel2.Controls.Add(Me.tbGridLayer)
        Me.Panel2.Controls.Add(Me.Label5)
        Me.Panel2.Controls.Add(Me.Label4)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Controls.Add(Me.tbXSpacing)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Location = New System.Drawing.Point(14, 47)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(313, 237)
        Me.Panel2.TabIndex = 6
        '
        'tbDecPl
        '
        Me.tbDecPl.Location = New System.Drawing.Point(122, 200)
        Me.tbDecPl.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.tbDecPl.Maximum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.tbDecPl.Name = "tbDecPl"
        Me.tbDecPl.Size = New System.Drawing.Size(38, 23)
        Me.tbDecPl.TabIndex = 20
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 202)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(89, 15)
        Me.Label8.TabIndex = 18
        Me.Label8.Text = "Decimal Places:"
        '
        'tbTextLayer
        '
        Me.tbTextLayer.Location = New System.Drawing.Point(122, 172)
        Me.tbTextLayer.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.tbTextLayer.Name = "tbTextLayer"
        Me.tbTextLayer.Size = New System.Drawing.Size(168, 23)
        Me.tbTextLayer.TabIndex = 9
        Me.tbTextLayer.Text = "GRIDTXT"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(34, 175)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(62, 15)
        Me.Label6.TabIndex = 17
        Me.Label6.Text = "Text Layer:"
        '
        'lblTicLen
        '
        Me.lblTicLen.AutoSize = True
        Me.lblTicLen.Location = New System.Drawing.Point(119, 237)
        Me.lblTicLen.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTicLen.Name = "lblTicLen"
        Me.lblTicLen.Size = New System.Drawing.Size(47, 15)
        Me.lblTicLen.TabIndex = 16
        Me.lblTicLen.Text = "Length:"
        Me.lblTicLen.Visible = False
        '
        'tbLen
        '
        Me.tbLen.Location = New System.Drawing.Point(181, 228)
        Me.tbLen.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.tbLen.Name = "tbLen"
        Me.tbLen.Size = New System.Drawing.Size(110, 23)
        Me.tbLen.TabIndex = 11
        Me.tbLen.TabStop = False
        Me.tbLen.Text = "10.0"
        Me.tbLen.Visible = False
        '
        'cbDrawTics
        '
        Me.cbDrawTics.AutoSize = True
        Me.cbDrawTics.Location = New System.Drawing.Point(19, 237)
        Me.cbDrawTics.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cbDrawTics.Name = "cbDrawTics"
        Me.cbDrawTics.Size = New System.Drawing.Size(77, 19)
        Me.cbDrawTics.TabIndex = 10
        Me.cbDrawTics.TabStop = False
        Me.cbDrawTics.Text = "Draw Tics"
        Me.cbDrawTics.UseVisualStyleBackColor = True
        Me.cbDrawTics.Visible = False
        '
        'cbMask
        '
        Me.cbMask.AutoSize = True
        Me.cbMask.Location = New System.Drawing.Point(19, 263)
        Me.cbMask.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cbMask.Name = "cbMask"
        Me.cbMask.Size = New System.Drawing.Size(78, 19)
        Me.cbMask.TabIndex = 12
        Me.cbMask.TabStop = False
        Me.cbMask.Text = "Mask Text"
        Me.cbMask.UseVisualStyleBackColor = True
        Me.cbMask.Visible = False
        '
        'tbYSpacing
        '
        Me.tbYSpacing.Location = New System.Drawing.Point(122, 43)
        Me.tbYSpacing.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.tbYSpacing.Name = "tbYSpacing"
        Me.tbYSpacing.Size = New System.Drawing.Size(168, 23)
        Me.tbYSpacing.TabIndex = 5
        Me.tbYSpacing.Text = "10.0"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(40, 46)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(62, 15)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Y Spacing:"
        '
        'tbHeight
        '
        Me.tbHeight.Location = New System.Drawing.Point(122, 140)
        Me.tbHeight.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.tbHeight.Name = "tbHeight"
        Me.tbHeight.Size = New System.Drawing.Size(168, 23)
        Me.tbHeight.TabIndex = 8
        Me.tbHeight.Text = "0.08"
        '
        'tbFont
        '
        Me.tbFont.Location = New System.Drawing.Point(122, 107)
        Me.tbFont.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.tbFont.Name = "tbFont"
        Me.tbFont.Size = New System.Drawing.Size(168, 23)
        Me.tbFont.TabIndex = 7
        Me.tbFont.Text = "ROMANS"
        Me.ToolTip1.SetToolTip(Me.tbFont, "Include extension on Font name")
        '
        'tbGridLayer
        '
        Me.tbGridLayer.Location = New System.Drawing.Point(122, 75)
        Me.tbGridLayer.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.tbGridLayer.Name = "tbGridLayer"
        Me.tbGridLayer.Size = New System.Drawing.Size(168, 23)
        Me.tbGridLayer.TabIndex = 6
        Me.tbGridLayer.Text = "GRIDX"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(26, 143)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(70, 15)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "Text Height:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(38, 111)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(58, 15)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Text Font:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(40, 78)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(63, 15)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Grid Layer:"
        '
        'tbXSpacing
        '
        Me.tbXSpacing.Location = New System.Drawing.Point(122, 10)
        Me.tbXSpacing.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.tbXSpacing.Name = "tbXSpacing"
        Me.tbXSpacing.Size = New System.Drawing.Size(168, 23)
        Me.tbXSpacing.TabIndex = 4
        Me.tbXSpacing.Text = "10.0"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(41, 14)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(62, 15)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "X Spacing:"
        '
        'btnSelectWindow
        '
        Me.btnSelectWindow.Location = New System.Drawing.Point(61, 452)
        Me.btnSelectWindow.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.btnSelectWindow.Name = "btnSelectWindow"
        Me.btnSelectWindow.Size = New System.Drawing.Size(226, 33)
        Me.btnSelectWindow.TabIndex = 7
        Me.btnSelectWindow.Text = "<<Select Window>>"
        Me.btnSelectWindow.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(14, 29)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(77, 15)
        Me.Label7.TabIndex = 8
        Me.Label7.Text = "Grid Settings:"
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.cbBottom)
        Me.Panel1.Controls.Add(Me.cbTop)
        Me.Panel1.Controls.Add(Me.cbRight)
        Me.Panel1.Controls.Add(Me.cbLeft)
        Me.Panel1.Location = New System.Drawing.Point(13, 315)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(152, 62)
        Me.Panel1.TabIndex = 9
        '
        'cbBottom
        '
        Me.cbBottom.AutoSize = True
        Me.cbBottom.Location = New System.Drawing.Point(82, 35)
        Me.cbBottom.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cbBottom.Name = "cbBottom"
        Me.cbBottom.Size = New System.Drawing.Size(66, 19)
        Me.cbBottom.TabIndex = 3
        Me.cbBottom.Text = "&Bottom"
        Me.cbBottom.UseVisualStyleBackColor = True
        '
        'cbTop
        '
        Me.cbTop.AutoSize = True
        Me.cbTop.Location = New System.Drawing.Point(82, 8)
        Me.cbTop.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cbTop.Name = "cbTop"
        Me.cbTop.Size = New System.Drawing.Size(46, 19)
        Me.cbTop.TabIndex = 2
        Me.cbTop.Text = "&Top"
        Me.cbTop.UseVisualStyleBackColor = True
        '
        'cbRight
        '
        Me.cbRight.AutoSize = True
        Me.cbRight.Location = New System.Drawing.Point(19, 35)
        Me.cbRight.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cbRight.Name = "cbRight"
        Me.cbRight.Size = New System.Drawing.Size(54, 19)
        Me.cbRight.TabIndex = 1
        Me.cbRight.Text = "&Right"
        Me.cbRight.UseVisualStyleBackColor = True
        '
        'cbLeft
        '
        Me.cbLeft.AutoSize = True
        Me.cbLeft.Checked = True
        Me.cbLeft.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbLeft.Location = New System.Drawing.Point(18, 8)
        Me.cbLeft.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cbLeft.Name = "cbLeft"
        Me.cbLeft.Size = New System.Drawing.Size(46, 19)
        Me.cbLeft.TabIndex = 0
        Me.cbLeft.Text = "&Left"
        Me.cbLeft.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(14, 294)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(66, 15)
        Me.Label9.TabIndex = 10
        Me.Label9.Text = "Placement:"
        '
        'cbReplaceGrid
        '
        Me.cbReplaceGrid.AutoSize = True
        Me.cbReplaceGrid.Checked = True
        Me.cbReplaceGrid.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbReplaceGrid.Location = New System.Drawing.Point(99, 426)
        Me.cbReplaceGrid.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.cbReplaceGrid.Name = "cbReplaceGrid"
        Me.cbReplaceGrid.Size = New System.Drawing.Size(135, 19)
        Me.cbReplaceGrid.TabIndex = 11
        Me.cbReplaceGrid.Text = "Replace Existing Grid"
        Me.cbReplaceGrid.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(186, 294)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(39, 15)
        Me.Label10.TabIndex = 12
        Me.Label10.Text = "Prefix:"
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel3.Controls.Add(Me.Label12)
        Me.Panel3.Controls.Add(Me.tbEast)
        Me.Panel3.Controls.Add(Me.Label11)
        Me.Panel3.Controls.Add(Me.tbNorth)
        Me.Panel3.Location = New System.Drawing.Point(184, 315)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(142, 61)
        Me.Panel3.TabIndex = 13
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(18, 39)
        Me.Label12.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(31, 15)
        Me.Label12.TabIndex = 3
        Me.Label12.Text = "East:"
        '
        'tbEast
        '
        Me.tbEast.Location = New System.Drawing.Point(61, 36)
        Me.tbEast.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.tbEast.Name = "tbEast"
        Me.tbEast.Size = New System.Drawing.Size(59, 23)
        Me.tbEast.TabIndex = 2
        Me.tbEast.Text = "E "
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(15, 12)
        Me.Label11.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(41, 15)
        Me.Label11.TabIndex = 1
        Me.Label11.Text = "North:"
        '
        'tbNorth
        '
        Me.tbNorth.Location = New System.Drawing.Point(61, 8)
        Me.tbNorth.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.tbNorth.Name = "tbNorth"
        Me.tbNorth.Size = New System.Drawing.Size(59, 23)
        Me.tbNorth.TabIndex = 0
        Me.tbNorth.Text = "N "
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.ForeColor = System.Drawing.Color.Blue
        Me.Label13.Location = New System.Drawing.Point(34, 506)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(257, 15)
        Me.Label13.TabIndex = 14
        Me.Label13.Text = "ZALVITROGrid Copyright 2026 Contoso Drafting, LLC"
        '
        'frmZALVITROGrid
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(342, 530)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.cbReplaceGrid)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.btnSelectWindow)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Margin = New System.Windows.Forms.Padding(4, 3, 4, 3)
        Me.Name = "frmZALVITROGrid"
        Me.Text = "ZALVITROGrid 2026"
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.tbDecPl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel2 As Panel
    Friend WithEvents tbTextLayer As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents lblTicLen As Label
    Friend WithEvents tbLen As TextBox
    Friend WithEvents cbDrawTics As CheckBox
    Friend WithEvents cbMask As CheckBox
    Friend WithEvents tbYSpacing As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents tbHeight As TextBox
    Friend WithEvents tbFont As TextBox
    Friend WithEvents tbGridLayer As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents tbXSpacing As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents btnSelectWindow As Button
    Friend WithEvents Label7 As Label
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents Label8 As Label
    Friend WithEvents tbDecPl As NumericUpDown
    Friend WithEvents Panel1 As Panel
    Friend WithEvents cbLeft As CheckBox
    Friend WithEvents Label9 As Label
    Friend WithEvents cbBottom As CheckBox
    Friend WithEvents cbTop As CheckBox
    Friend WithEvents cbRight As CheckBox
    Friend WithEvents cbReplaceGrid As CheckBox
    Friend WithEvents Label10 As Label
    Friend WithEvents Panel3 As Panel
    Friend WithEvents tbNorth As TextBox
    Friend WithEvents Label12 As Label
    Friend WithEvents tbEast As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents Label13 As Label
End Class
