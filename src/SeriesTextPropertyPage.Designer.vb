<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SeriesTextPropertyPage
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SeriesTextPropertyPage))
        Me.Image2 = New System.Windows.Forms.PictureBox
        Me.lblTitle2 = New System.Windows.Forms.Label
        Me.lblTitle = New System.Windows.Forms.Label
        Me.frameSeriesTextProperties = New System.Windows.Forms.GroupBox
        Me.txtWrapLength = New System.Windows.Forms.TextBox
        Me.chkWrapText = New System.Windows.Forms.CheckBox
        Me.cmbThematicSeriesFrame = New System.Windows.Forms.ComboBox
        Me.OptTextSourceTheme = New System.Windows.Forms.RadioButton
        Me.cmbSeriesIndexElement = New System.Windows.Forms.ComboBox
        Me.OptTextSourceSeriesIndex = New System.Windows.Forms.RadioButton
        Me.OptTextSourceMapSeries = New System.Windows.Forms.RadioButton
        Me.OptTextSourceLayout = New System.Windows.Forms.RadioButton
        Me.cmdExpression = New System.Windows.Forms.Button
        Me.txtExpression = New System.Windows.Forms.TextBox
        Me.chkHideText = New System.Windows.Forms.CheckBox
        Me.cmbMapSeriesFrame = New System.Windows.Forms.ComboBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label1_2 = New System.Windows.Forms.Label
        CType(Me.Image2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.frameSeriesTextProperties.SuspendLayout()
        Me.SuspendLayout()
        '
        'Image2
        '
        Me.Image2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Image2.Image = CType(resources.GetObject("Image2.Image"), System.Drawing.Image)
        Me.Image2.Location = New System.Drawing.Point(10, 10)
        Me.Image2.Name = "Image2"
        Me.Image2.Size = New System.Drawing.Size(16, 16)
        Me.Image2.TabIndex = 15
        Me.Image2.TabStop = False
        '
        'lblTitle2
        '
        Me.lblTitle2.BackColor = System.Drawing.Color.Transparent
        Me.lblTitle2.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTitle2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle2.Location = New System.Drawing.Point(164, 10)
        Me.lblTitle2.Name = "lblTitle2"
        Me.lblTitle2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTitle2.Size = New System.Drawing.Size(282, 25)
        Me.lblTitle2.TabIndex = 14
        Me.lblTitle2.Text = "(some properties override Text Element properties.)"
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblTitle.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTitle.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTitle.Location = New System.Drawing.Point(29, 10)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTitle.Size = New System.Drawing.Size(144, 17)
        Me.lblTitle.TabIndex = 13
        Me.lblTitle.Text = "Series Text Properties"
        '
        'frameSeriesTextProperties
        '
        Me.frameSeriesTextProperties.BackColor = System.Drawing.Color.Transparent
        Me.frameSeriesTextProperties.Controls.Add(Me.txtWrapLength)
        Me.frameSeriesTextProperties.Controls.Add(Me.chkWrapText)
        Me.frameSeriesTextProperties.Controls.Add(Me.cmbThematicSeriesFrame)
        Me.frameSeriesTextProperties.Controls.Add(Me.OptTextSourceTheme)
        Me.frameSeriesTextProperties.Controls.Add(Me.cmbSeriesIndexElement)
        Me.frameSeriesTextProperties.Controls.Add(Me.OptTextSourceSeriesIndex)
        Me.frameSeriesTextProperties.Controls.Add(Me.OptTextSourceMapSeries)
        Me.frameSeriesTextProperties.Controls.Add(Me.OptTextSourceLayout)
        Me.frameSeriesTextProperties.Controls.Add(Me.cmdExpression)
        Me.frameSeriesTextProperties.Controls.Add(Me.txtExpression)
        Me.frameSeriesTextProperties.Controls.Add(Me.chkHideText)
        Me.frameSeriesTextProperties.Controls.Add(Me.cmbMapSeriesFrame)
        Me.frameSeriesTextProperties.Controls.Add(Me.Label7)
        Me.frameSeriesTextProperties.Controls.Add(Me.Label6)
        Me.frameSeriesTextProperties.Controls.Add(Me.Label4)
        Me.frameSeriesTextProperties.Controls.Add(Me.Label2)
        Me.frameSeriesTextProperties.Controls.Add(Me.Label3)
        Me.frameSeriesTextProperties.Controls.Add(Me.Label1_2)
        Me.frameSeriesTextProperties.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frameSeriesTextProperties.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frameSeriesTextProperties.Location = New System.Drawing.Point(10, 32)
        Me.frameSeriesTextProperties.Name = "frameSeriesTextProperties"
        Me.frameSeriesTextProperties.Padding = New System.Windows.Forms.Padding(0)
        Me.frameSeriesTextProperties.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frameSeriesTextProperties.Size = New System.Drawing.Size(417, 511)
        Me.frameSeriesTextProperties.TabIndex = 16
        Me.frameSeriesTextProperties.TabStop = False
        '
        'txtWrapLength
        '
        Me.txtWrapLength.AcceptsReturn = True
        Me.txtWrapLength.BackColor = System.Drawing.SystemColors.Window
        Me.txtWrapLength.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtWrapLength.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtWrapLength.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtWrapLength.Location = New System.Drawing.Point(184, 477)
        Me.txtWrapLength.MaxLength = 0
        Me.txtWrapLength.Name = "txtWrapLength"
        Me.txtWrapLength.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtWrapLength.Size = New System.Drawing.Size(41, 20)
        Me.txtWrapLength.TabIndex = 20
        Me.txtWrapLength.Text = "0"
        Me.txtWrapLength.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'chkWrapText
        '
        Me.chkWrapText.BackColor = System.Drawing.Color.Transparent
        Me.chkWrapText.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkWrapText.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkWrapText.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkWrapText.Location = New System.Drawing.Point(24, 477)
        Me.chkWrapText.Name = "chkWrapText"
        Me.chkWrapText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkWrapText.Size = New System.Drawing.Size(163, 21)
        Me.chkWrapText.TabIndex = 19
        Me.chkWrapText.Text = "Wrap text if longer than"
        Me.chkWrapText.UseVisualStyleBackColor = False
        '
        'cmbThematicSeriesFrame
        '
        Me.cmbThematicSeriesFrame.BackColor = System.Drawing.SystemColors.Window
        Me.cmbThematicSeriesFrame.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbThematicSeriesFrame.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbThematicSeriesFrame.Enabled = False
        Me.cmbThematicSeriesFrame.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbThematicSeriesFrame.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbThematicSeriesFrame.Location = New System.Drawing.Point(48, 194)
        Me.cmbThematicSeriesFrame.Name = "cmbThematicSeriesFrame"
        Me.cmbThematicSeriesFrame.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbThematicSeriesFrame.Size = New System.Drawing.Size(359, 22)
        Me.cmbThematicSeriesFrame.TabIndex = 18
        '
        'OptTextSourceTheme
        '
        Me.OptTextSourceTheme.BackColor = System.Drawing.Color.Transparent
        Me.OptTextSourceTheme.Cursor = System.Windows.Forms.Cursors.Default
        Me.OptTextSourceTheme.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptTextSourceTheme.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OptTextSourceTheme.Location = New System.Drawing.Point(24, 172)
        Me.OptTextSourceTheme.Name = "OptTextSourceTheme"
        Me.OptTextSourceTheme.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OptTextSourceTheme.Size = New System.Drawing.Size(297, 17)
        Me.OptTextSourceTheme.TabIndex = 17
        Me.OptTextSourceTheme.TabStop = True
        Me.OptTextSourceTheme.Text = "Get text from a Thematic Index Frame:"
        Me.OptTextSourceTheme.UseVisualStyleBackColor = False
        '
        'cmbSeriesIndexElement
        '
        Me.cmbSeriesIndexElement.BackColor = System.Drawing.SystemColors.Window
        Me.cmbSeriesIndexElement.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbSeriesIndexElement.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSeriesIndexElement.Enabled = False
        Me.cmbSeriesIndexElement.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbSeriesIndexElement.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbSeriesIndexElement.Location = New System.Drawing.Point(48, 242)
        Me.cmbSeriesIndexElement.Name = "cmbSeriesIndexElement"
        Me.cmbSeriesIndexElement.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbSeriesIndexElement.Size = New System.Drawing.Size(359, 22)
        Me.cmbSeriesIndexElement.TabIndex = 14
        '
        'OptTextSourceSeriesIndex
        '
        Me.OptTextSourceSeriesIndex.BackColor = System.Drawing.Color.Transparent
        Me.OptTextSourceSeriesIndex.Cursor = System.Windows.Forms.Cursors.Default
        Me.OptTextSourceSeriesIndex.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptTextSourceSeriesIndex.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OptTextSourceSeriesIndex.Location = New System.Drawing.Point(24, 220)
        Me.OptTextSourceSeriesIndex.Name = "OptTextSourceSeriesIndex"
        Me.OptTextSourceSeriesIndex.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OptTextSourceSeriesIndex.Size = New System.Drawing.Size(233, 17)
        Me.OptTextSourceSeriesIndex.TabIndex = 13
        Me.OptTextSourceSeriesIndex.TabStop = True
        Me.OptTextSourceSeriesIndex.Text = "Get text from a Series Index Frame:"
        Me.OptTextSourceSeriesIndex.UseVisualStyleBackColor = False
        '
        'OptTextSourceMapSeries
        '
        Me.OptTextSourceMapSeries.BackColor = System.Drawing.Color.Transparent
        Me.OptTextSourceMapSeries.Cursor = System.Windows.Forms.Cursors.Default
        Me.OptTextSourceMapSeries.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptTextSourceMapSeries.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OptTextSourceMapSeries.Location = New System.Drawing.Point(24, 127)
        Me.OptTextSourceMapSeries.Name = "OptTextSourceMapSeries"
        Me.OptTextSourceMapSeries.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OptTextSourceMapSeries.Size = New System.Drawing.Size(337, 17)
        Me.OptTextSourceMapSeries.TabIndex = 12
        Me.OptTextSourceMapSeries.TabStop = True
        Me.OptTextSourceMapSeries.Text = "Get text from a Map Series Frame:"
        Me.OptTextSourceMapSeries.UseVisualStyleBackColor = False
        '
        'OptTextSourceLayout
        '
        Me.OptTextSourceLayout.BackColor = System.Drawing.Color.Transparent
        Me.OptTextSourceLayout.Cursor = System.Windows.Forms.Cursors.Default
        Me.OptTextSourceLayout.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptTextSourceLayout.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OptTextSourceLayout.Location = New System.Drawing.Point(24, 104)
        Me.OptTextSourceLayout.Name = "OptTextSourceLayout"
        Me.OptTextSourceLayout.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OptTextSourceLayout.Size = New System.Drawing.Size(377, 17)
        Me.OptTextSourceLayout.TabIndex = 11
        Me.OptTextSourceLayout.TabStop = True
        Me.OptTextSourceLayout.Text = "Get text from the book or series layout  (page number, etc.)"
        Me.OptTextSourceLayout.UseVisualStyleBackColor = False
        '
        'cmdExpression
        '
        Me.cmdExpression.BackColor = System.Drawing.Color.Transparent
        Me.cmdExpression.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdExpression.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdExpression.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdExpression.Location = New System.Drawing.Point(320, 406)
        Me.cmdExpression.Name = "cmdExpression"
        Me.cmdExpression.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdExpression.Size = New System.Drawing.Size(85, 23)
        Me.cmdExpression.TabIndex = 8
        Me.cmdExpression.Text = "Expression..."
        Me.cmdExpression.UseVisualStyleBackColor = False
        '
        'txtExpression
        '
        Me.txtExpression.AcceptsReturn = True
        Me.txtExpression.BackColor = System.Drawing.SystemColors.Window
        Me.txtExpression.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtExpression.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtExpression.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtExpression.Location = New System.Drawing.Point(24, 405)
        Me.txtExpression.MaxLength = 0
        Me.txtExpression.Multiline = True
        Me.txtExpression.Name = "txtExpression"
        Me.txtExpression.ReadOnly = True
        Me.txtExpression.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtExpression.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtExpression.Size = New System.Drawing.Size(289, 64)
        Me.txtExpression.TabIndex = 7
        Me.txtExpression.Text = "Text1"
        '
        'chkHideText
        '
        Me.chkHideText.BackColor = System.Drawing.Color.Transparent
        Me.chkHideText.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkHideText.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkHideText.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkHideText.Location = New System.Drawing.Point(8, 333)
        Me.chkHideText.Name = "chkHideText"
        Me.chkHideText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkHideText.Size = New System.Drawing.Size(395, 21)
        Me.chkHideText.TabIndex = 5
        Me.chkHideText.Text = "If parent series frame isn't visible, hide the series text as well"
        Me.chkHideText.UseVisualStyleBackColor = False
        '
        'cmbMapSeriesFrame
        '
        Me.cmbMapSeriesFrame.BackColor = System.Drawing.SystemColors.Window
        Me.cmbMapSeriesFrame.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmbMapSeriesFrame.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMapSeriesFrame.Enabled = False
        Me.cmbMapSeriesFrame.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbMapSeriesFrame.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cmbMapSeriesFrame.Location = New System.Drawing.Point(48, 146)
        Me.cmbMapSeriesFrame.Name = "cmbMapSeriesFrame"
        Me.cmbMapSeriesFrame.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmbMapSeriesFrame.Size = New System.Drawing.Size(359, 22)
        Me.cmbMapSeriesFrame.TabIndex = 3
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label7.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(232, 481)
        Me.Label7.Name = "Label7"
        Me.Label7.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label7.Size = New System.Drawing.Size(105, 17)
        Me.Label7.TabIndex = 21
        Me.Label7.Text = "characters"
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(8, 88)
        Me.Label6.Name = "Label6"
        Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label6.Size = New System.Drawing.Size(105, 17)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "Label Source:"
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(8, 357)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(105, 17)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Label Expression:"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(24, 373)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(377, 30)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "The text in the label is determined by an expression that extracts information fr" & _
            "om its source."
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(8, 288)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(393, 48)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Sometimes a series element (Map Series Frame, etc.) doesn't appear on every page " & _
            "in the series.  The series text can be set to follow its parent frame's visibili" & _
            "ty."
        '
        'Label1_2
        '
        Me.Label1_2.BackColor = System.Drawing.Color.Transparent
        Me.Label1_2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1_2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1_2.Location = New System.Drawing.Point(8, 16)
        Me.Label1_2.Name = "Label1_2"
        Me.Label1_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1_2.Size = New System.Drawing.Size(399, 72)
        Me.Label1_2.TabIndex = 4
        Me.Label1_2.Text = resources.GetString("Label1_2.Text")
        '
        'SeriesTextPropertyPage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.frameSeriesTextProperties)
        Me.Controls.Add(Me.Image2)
        Me.Controls.Add(Me.lblTitle2)
        Me.Controls.Add(Me.lblTitle)
        Me.Name = "SeriesTextPropertyPage"
        Me.Size = New System.Drawing.Size(440, 558)
        CType(Me.Image2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.frameSeriesTextProperties.ResumeLayout(False)
        Me.frameSeriesTextProperties.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents Image2 As System.Windows.Forms.PictureBox
    Public WithEvents lblTitle2 As System.Windows.Forms.Label
    Public WithEvents lblTitle As System.Windows.Forms.Label
    Public WithEvents frameSeriesTextProperties As System.Windows.Forms.GroupBox
    Public WithEvents txtWrapLength As System.Windows.Forms.TextBox
    Public WithEvents chkWrapText As System.Windows.Forms.CheckBox
    Public WithEvents cmbThematicSeriesFrame As System.Windows.Forms.ComboBox
    Public WithEvents OptTextSourceTheme As System.Windows.Forms.RadioButton
    Public WithEvents cmbSeriesIndexElement As System.Windows.Forms.ComboBox
    Public WithEvents OptTextSourceSeriesIndex As System.Windows.Forms.RadioButton
    Public WithEvents OptTextSourceMapSeries As System.Windows.Forms.RadioButton
    Public WithEvents OptTextSourceLayout As System.Windows.Forms.RadioButton
    Public WithEvents cmdExpression As System.Windows.Forms.Button
    Public WithEvents txtExpression As System.Windows.Forms.TextBox
    Public WithEvents chkHideText As System.Windows.Forms.CheckBox
    Public WithEvents cmbMapSeriesFrame As System.Windows.Forms.ComboBox
    Public WithEvents Label7 As System.Windows.Forms.Label
    Public WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents Label1_2 As System.Windows.Forms.Label

End Class
