Partial Friend Class Form1
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTipMain = New System.Windows.Forms.ToolTip(components)
        Me.chkEccentric = New System.Windows.Forms.CheckBox
        Me.cmdQuery = New System.Windows.Forms.Button
        Me.cmdOptionsOK = New System.Windows.Forms.Button
        Me.chkSmoothing = New System.Windows.Forms.CheckBox
        Me.txtBeginYear = New System.Windows.Forms.TextBox
        Me.txtBeginPeriod = New System.Windows.Forms.TextBox
        Me.txtEndYear = New System.Windows.Forms.TextBox
        Me.txtEndPeriod = New System.Windows.Forms.TextBox
        Me.txtBeginDay = New System.Windows.Forms.TextBox
        Me.txtEndDay = New System.Windows.Forms.TextBox
        Me.Option1 = New System.Windows.Forms.RadioButton
        Me.Option2 = New System.Windows.Forms.RadioButton
        Me.cmdAggOK = New System.Windows.Forms.Button
        Me.optDaily = New System.Windows.Forms.RadioButton
        Me.optMonthly = New System.Windows.Forms.RadioButton
        Me.optQuarterly = New System.Windows.Forms.RadioButton
        Me.optAnnual = New System.Windows.Forms.RadioButton
        Me.optMultiYear = New System.Windows.Forms.RadioButton
        Me.CommonDialog1Open = New System.Windows.Forms.OpenFileDialog
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblBeginPeriod = New System.Windows.Forms.Label
        Me.lblEndPeriod = New System.Windows.Forms.Label
        Me.lblBeginDay = New System.Windows.Forms.Label
        Me.lblEndDay = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.lblCount = New System.Windows.Forms.Label
        Me.lblStatus = New System.Windows.Forms.Label
        Me.SuspendLayout()
        Me.chkEccentric.BackColor = System.Drawing.SystemColors.Control
        Me.chkEccentric.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkEccentric.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkEccentric.Location = New System.Drawing.Point(218, 138)
        Me.chkEccentric.Margin = New System.Windows.Forms.Padding(2)
        Me.chkEccentric.Name = "chkEccentric"
        Me.chkEccentric.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkEccentric.Size = New System.Drawing.Size(106, 28)
        Me.chkEccentric.TabIndex = 9
        Me.chkEccentric.Text = "Eccentric Calendar"
        Me.ToolTipMain.SetToolTip(Me.chkEccentric, "Modifies 4th quarter dates to move them to following year, Q1")
        Me.chkEccentric.UseVisualStyleBackColor = False
        Me.cmdQuery.BackColor = System.Drawing.SystemColors.Control
        Me.cmdQuery.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdQuery.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdQuery.Location = New System.Drawing.Point(225, 276)
        Me.cmdQuery.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdQuery.Name = "cmdQuery"
        Me.cmdQuery.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdQuery.Size = New System.Drawing.Size(144, 34)
        Me.cmdQuery.TabIndex = 27
        Me.cmdQuery.Text = "Query Subtopics"
        Me.cmdQuery.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdQuery.UseVisualStyleBackColor = False
        Me.cmdOptionsOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOptionsOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOptionsOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOptionsOK.Location = New System.Drawing.Point(225, 219)
        Me.cmdOptionsOK.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdOptionsOK.Name = "cmdOptionsOK"
        Me.cmdOptionsOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOptionsOK.Size = New System.Drawing.Size(144, 34)
        Me.cmdOptionsOK.TabIndex = 19
        Me.cmdOptionsOK.Text = "OK"
        Me.cmdOptionsOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdOptionsOK.UseVisualStyleBackColor = False
        Me.chkSmoothing.BackColor = System.Drawing.SystemColors.Control
        Me.chkSmoothing.Checked = True
        Me.chkSmoothing.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSmoothing.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkSmoothing.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSmoothing.Location = New System.Drawing.Point(218, 171)
        Me.chkSmoothing.Margin = New System.Windows.Forms.Padding(2)
        Me.chkSmoothing.Name = "chkSmoothing"
        Me.chkSmoothing.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkSmoothing.Size = New System.Drawing.Size(159, 28)
        Me.chkSmoothing.TabIndex = 18
        Me.chkSmoothing.Text = "Smoothing on Raw Data Series"
        Me.chkSmoothing.UseVisualStyleBackColor = False
        Me.txtBeginYear.AcceptsReturn = True
        Me.txtBeginYear.BackColor = System.Drawing.SystemColors.Window
        Me.txtBeginYear.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtBeginYear.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtBeginYear.Location = New System.Drawing.Point(8, 73)
        Me.txtBeginYear.Margin = New System.Windows.Forms.Padding(2)
        Me.txtBeginYear.MaxLength = 0
        Me.txtBeginYear.Name = "txtBeginYear"
        Me.txtBeginYear.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtBeginYear.Size = New System.Drawing.Size(51, 20)
        Me.txtBeginYear.TabIndex = 17
        Me.txtBeginYear.Text = "Text1"
        Me.txtBeginPeriod.AcceptsReturn = True
        Me.txtBeginPeriod.BackColor = System.Drawing.SystemColors.Window
        Me.txtBeginPeriod.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtBeginPeriod.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtBeginPeriod.Location = New System.Drawing.Point(75, 73)
        Me.txtBeginPeriod.Margin = New System.Windows.Forms.Padding(2)
        Me.txtBeginPeriod.MaxLength = 0
        Me.txtBeginPeriod.Name = "txtBeginPeriod"
        Me.txtBeginPeriod.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtBeginPeriod.Size = New System.Drawing.Size(26, 20)
        Me.txtBeginPeriod.TabIndex = 16
        Me.txtBeginPeriod.Text = "Text2"
        Me.txtBeginPeriod.Visible = False
        Me.txtEndYear.AcceptsReturn = True
        Me.txtEndYear.BackColor = System.Drawing.SystemColors.Window
        Me.txtEndYear.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtEndYear.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtEndYear.Location = New System.Drawing.Point(8, 146)
        Me.txtEndYear.Margin = New System.Windows.Forms.Padding(2)
        Me.txtEndYear.MaxLength = 0
        Me.txtEndYear.Name = "txtEndYear"
        Me.txtEndYear.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtEndYear.Size = New System.Drawing.Size(51, 20)
        Me.txtEndYear.TabIndex = 15
        Me.txtEndYear.Text = "Text3"
        Me.txtEndPeriod.AcceptsReturn = True
        Me.txtEndPeriod.BackColor = System.Drawing.SystemColors.Window
        Me.txtEndPeriod.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtEndPeriod.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtEndPeriod.Location = New System.Drawing.Point(75, 146)
        Me.txtEndPeriod.Margin = New System.Windows.Forms.Padding(2)
        Me.txtEndPeriod.MaxLength = 0
        Me.txtEndPeriod.Name = "txtEndPeriod"
        Me.txtEndPeriod.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtEndPeriod.Size = New System.Drawing.Size(26, 20)
        Me.txtEndPeriod.TabIndex = 14
        Me.txtEndPeriod.Text = "Text4"
        Me.txtEndPeriod.Visible = False
        Me.txtBeginDay.AcceptsReturn = True
        Me.txtBeginDay.BackColor = System.Drawing.SystemColors.Window
        Me.txtBeginDay.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtBeginDay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtBeginDay.Location = New System.Drawing.Point(120, 73)
        Me.txtBeginDay.Margin = New System.Windows.Forms.Padding(2)
        Me.txtBeginDay.MaxLength = 0
        Me.txtBeginDay.Name = "txtBeginDay"
        Me.txtBeginDay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtBeginDay.Size = New System.Drawing.Size(26, 20)
        Me.txtBeginDay.TabIndex = 13
        Me.txtBeginDay.Text = "Text5"
        Me.txtBeginDay.Visible = False
        Me.txtEndDay.AcceptsReturn = True
        Me.txtEndDay.BackColor = System.Drawing.SystemColors.Window
        Me.txtEndDay.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtEndDay.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtEndDay.Location = New System.Drawing.Point(120, 146)
        Me.txtEndDay.Margin = New System.Windows.Forms.Padding(2)
        Me.txtEndDay.MaxLength = 0
        Me.txtEndDay.Name = "txtEndDay"
        Me.txtEndDay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtEndDay.Size = New System.Drawing.Size(26, 20)
        Me.txtEndDay.TabIndex = 12
        Me.txtEndDay.Text = "Text6"
        Me.txtEndDay.Visible = False
        Me.Option1.BackColor = System.Drawing.SystemColors.Control
        Me.Option1.Checked = True
        Me.Option1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Option1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Option1.Location = New System.Drawing.Point(232, 65)
        Me.Option1.Margin = New System.Windows.Forms.Padding(2)
        Me.Option1.Name = "Option1"
        Me.Option1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Option1.Size = New System.Drawing.Size(62, 17)
        Me.Option1.TabIndex = 11
        Me.Option1.TabStop = True
        Me.Option1.Text = "1"
        Me.Option1.UseVisualStyleBackColor = False
        Me.Option2.BackColor = System.Drawing.SystemColors.Control
        Me.Option2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Option2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Option2.Location = New System.Drawing.Point(232, 98)
        Me.Option2.Margin = New System.Windows.Forms.Padding(2)
        Me.Option2.Name = "Option2"
        Me.Option2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Option2.Size = New System.Drawing.Size(62, 17)
        Me.Option2.TabIndex = 10
        Me.Option2.TabStop = True
        Me.Option2.Text = "2"
        Me.Option2.UseVisualStyleBackColor = False
        Me.cmdAggOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAggOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAggOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAggOK.Location = New System.Drawing.Point(472, 228)
        Me.cmdAggOK.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdAggOK.Name = "cmdAggOK"
        Me.cmdAggOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAggOK.Size = New System.Drawing.Size(144, 34)
        Me.cmdAggOK.TabIndex = 8
        Me.cmdAggOK.Text = "Select"
        Me.cmdAggOK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdAggOK.UseVisualStyleBackColor = False
        Me.optDaily.BackColor = System.Drawing.SystemColors.Control
        Me.optDaily.Cursor = System.Windows.Forms.Cursors.Default
        Me.optDaily.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optDaily.Location = New System.Drawing.Point(495, 8)
        Me.optDaily.Margin = New System.Windows.Forms.Padding(2)
        Me.optDaily.Name = "optDaily"
        Me.optDaily.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optDaily.Size = New System.Drawing.Size(94, 34)
        Me.optDaily.TabIndex = 7
        Me.optDaily.TabStop = True
        Me.optDaily.Text = "Daily"
        Me.optDaily.UseVisualStyleBackColor = False
        Me.optMonthly.BackColor = System.Drawing.SystemColors.Control
        Me.optMonthly.Cursor = System.Windows.Forms.Cursors.Default
        Me.optMonthly.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optMonthly.Location = New System.Drawing.Point(495, 50)
        Me.optMonthly.Margin = New System.Windows.Forms.Padding(2)
        Me.optMonthly.Name = "optMonthly"
        Me.optMonthly.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optMonthly.Size = New System.Drawing.Size(94, 34)
        Me.optMonthly.TabIndex = 6
        Me.optMonthly.TabStop = True
        Me.optMonthly.Text = "Monthly"
        Me.optMonthly.UseVisualStyleBackColor = False
        Me.optQuarterly.BackColor = System.Drawing.SystemColors.Control
        Me.optQuarterly.Cursor = System.Windows.Forms.Cursors.Default
        Me.optQuarterly.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optQuarterly.Location = New System.Drawing.Point(495, 92)
        Me.optQuarterly.Margin = New System.Windows.Forms.Padding(2)
        Me.optQuarterly.Name = "optQuarterly"
        Me.optQuarterly.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optQuarterly.Size = New System.Drawing.Size(94, 34)
        Me.optQuarterly.TabIndex = 5
        Me.optQuarterly.TabStop = True
        Me.optQuarterly.Text = "Quarterly"
        Me.optQuarterly.UseVisualStyleBackColor = False
        Me.optAnnual.BackColor = System.Drawing.SystemColors.Control
        Me.optAnnual.Cursor = System.Windows.Forms.Cursors.Default
        Me.optAnnual.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optAnnual.Location = New System.Drawing.Point(495, 134)
        Me.optAnnual.Margin = New System.Windows.Forms.Padding(2)
        Me.optAnnual.Name = "optAnnual"
        Me.optAnnual.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optAnnual.Size = New System.Drawing.Size(94, 34)
        Me.optAnnual.TabIndex = 4
        Me.optAnnual.TabStop = True
        Me.optAnnual.Text = "Annual"
        Me.optAnnual.UseVisualStyleBackColor = False
        Me.optMultiYear.BackColor = System.Drawing.SystemColors.Control
        Me.optMultiYear.Cursor = System.Windows.Forms.Cursors.Default
        Me.optMultiYear.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optMultiYear.Location = New System.Drawing.Point(495, 176)
        Me.optMultiYear.Margin = New System.Windows.Forms.Padding(2)
        Me.optMultiYear.Name = "optMultiYear"
        Me.optMultiYear.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optMultiYear.Size = New System.Drawing.Size(94, 34)
        Me.optMultiYear.TabIndex = 3
        Me.optMultiYear.TabStop = True
        Me.optMultiYear.Text = "Multiple Years"
        Me.optMultiYear.UseVisualStyleBackColor = False
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.Enabled = False
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(502, 317)
        Me.cmdCancel.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(92, 26)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.cmdCancel.UseVisualStyleBackColor = False
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(8, 41)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(62, 26)
        Me.Label2.TabIndex = 26
        Me.Label2.Text = "Beginning Year"
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(8, 130)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(62, 18)
        Me.Label3.TabIndex = 25
        Me.Label3.Text = "Ending Year"
        Me.lblBeginPeriod.BackColor = System.Drawing.SystemColors.Control
        Me.lblBeginPeriod.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBeginPeriod.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblBeginPeriod.Location = New System.Drawing.Point(73, 57)
        Me.lblBeginPeriod.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblBeginPeriod.Name = "lblBeginPeriod"
        Me.lblBeginPeriod.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblBeginPeriod.Size = New System.Drawing.Size(39, 18)
        Me.lblBeginPeriod.TabIndex = 24
        Me.lblBeginPeriod.Text = "Month"
        Me.lblEndPeriod.BackColor = System.Drawing.SystemColors.Control
        Me.lblEndPeriod.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblEndPeriod.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEndPeriod.Location = New System.Drawing.Point(73, 130)
        Me.lblEndPeriod.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblEndPeriod.Name = "lblEndPeriod"
        Me.lblEndPeriod.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblEndPeriod.Size = New System.Drawing.Size(46, 18)
        Me.lblEndPeriod.TabIndex = 23
        Me.lblEndPeriod.Text = "Month"
        Me.lblBeginDay.BackColor = System.Drawing.SystemColors.Control
        Me.lblBeginDay.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBeginDay.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblBeginDay.Location = New System.Drawing.Point(120, 57)
        Me.lblBeginDay.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblBeginDay.Name = "lblBeginDay"
        Me.lblBeginDay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblBeginDay.Size = New System.Drawing.Size(54, 26)
        Me.lblBeginDay.TabIndex = 22
        Me.lblBeginDay.Text = "Day"
        Me.lblEndDay.BackColor = System.Drawing.SystemColors.Control
        Me.lblEndDay.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblEndDay.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEndDay.Location = New System.Drawing.Point(120, 130)
        Me.lblEndDay.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblEndDay.Name = "lblEndDay"
        Me.lblEndDay.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblEndDay.Size = New System.Drawing.Size(46, 18)
        Me.lblEndDay.TabIndex = 21
        Me.lblEndDay.Text = "Day"
        Me.Label6.BackColor = System.Drawing.SystemColors.Control
        Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(232, 41)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label6.Size = New System.Drawing.Size(129, 18)
        Me.Label6.TabIndex = 20
        Me.Label6.Text = "Dimensions to Extract"
        Me.lblCount.BackColor = System.Drawing.SystemColors.Control
        Me.lblCount.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCount.Location = New System.Drawing.Point(248, 8)
        Me.lblCount.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblCount.Name = "lblCount"
        Me.lblCount.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCount.Size = New System.Drawing.Size(69, 18)
        Me.lblCount.TabIndex = 1
        Me.lblStatus.AutoSize = True
        Me.lblStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lblStatus.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblStatus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblStatus.Location = New System.Drawing.Point(8, 8)
        Me.lblStatus.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblStatus.Size = New System.Drawing.Size(150, 13)
        Me.lblStatus.TabIndex = 0
        Me.lblStatus.Text = "(c) 2016 Northwind Labs"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.AcceptButton = Me.cmdOptionsOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(622, 497)
        Me.Controls.Add(Me.cmdQuery)
        Me.Controls.Add(Me.cmdOptionsOK)
        Me.Controls.Add(Me.chkSmoothing)
        Me.Controls.Add(Me.txtBeginYear)
        Me.Controls.Add(Me.txtBeginPeriod)
        Me.Controls.Add(Me.txtEndYear)
        Me.Controls.Add(Me.txtEndPeriod)
        Me.Controls.Add(Me.txtBeginDay)
        Me.Controls.Add(Me.txtEndDay)
        Me.Controls.Add(Me.Option1)
        Me.Controls.Add(Me.Option2)
        Me.Controls.Add(Me.chkEccentric)
        Me.Controls.Add(Me.cmdAggOK)
        Me.Controls.Add(Me.optDaily)
        Me.Controls.Add(Me.optMonthly)
        Me.Controls.Add(Me.optQuarterly)
        Me.Controls.Add(Me.optAnnual)
        Me.Controls.Add(Me.optMultiYear)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblBeginPeriod)
        Me.Controls.Add(Me.lblEndPeriod)
        Me.Controls.Add(Me.lblBeginDay)
        Me.Controls.Add(Me.lblEndDay)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.lblCount)
        Me.Controls.Add(Me.lblStatus)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(25, 69)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.Text = "WinCalc"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
#End Region

    ''' <summary>
    ''' Reruns Form_Load on this instance without rebuilding the designer controls.
    ''' </summary>
    Public Sub ReLoadForm(ByVal addEvents As Boolean)

        Call Form_Load()

    End Sub
End Class
