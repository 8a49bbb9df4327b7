<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmmProperties
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmmProperties))
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.lblMatCode = New System.Windows.Forms.Label()
        Me.lblDesc = New System.Windows.Forms.Label()
        Me.lblName = New System.Windows.Forms.Label()
        Me.lblMatFilter = New System.Windows.Forms.Label()
        Me.lblThickFilter = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btnUpdate = New System.Windows.Forms.Button()
        Me.cboCode = New System.Windows.Forms.ComboBox()
        Me.lblCodeFilter = New System.Windows.Forms.Label()
        Me.cboThickness = New System.Windows.Forms.ComboBox()
        Me.cboMaterial = New System.Windows.Forms.ComboBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.txtMatCode = New System.Windows.Forms.TextBox()
        Me.lblPartDesc = New System.Windows.Forms.Label()
        Me.lblPartName = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.gvMatCodes = New System.Windows.Forms.DataGridView()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.gvMatCodes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnApply
        '
        Me.btnApply.Location = New System.Drawing.Point(302, 578)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(105, 25)
        Me.btnApply.TabIndex = 5
        Me.btnApply.Text = "Apply"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(175, 578)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(105, 25)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(46, 578)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(105, 25)
        Me.btnClose.TabIndex = 7
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(16, 13)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(274, 16)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "SylaNia 3D Manufacturing Properties"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(402, 13)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(37, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 2
        Me.PictureBox1.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.lblMatCode)
        Me.Panel2.Controls.Add(Me.lblDesc)
        Me.Panel2.Controls.Add(Me.lblName)
        Me.Panel2.Location = New System.Drawing.Point(7, 58)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(160, 113)
        Me.Panel2.TabIndex = 3
        '
        'lblMatCode
        '
        Me.lblMatCode.Location = New System.Drawing.Point(9, 76)
        Me.lblMatCode.Name = "lblMatCode"
        Me.lblMatCode.Size = New System.Drawing.Size(148, 20)
        Me.lblMatCode.TabIndex = 97
        Me.lblMatCode.Text = "Mat. Code [Stock Number]:"
        Me.lblMatCode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDesc
        '
        Me.lblDesc.Location = New System.Drawing.Point(9, 43)
        Me.lblDesc.Name = "lblDesc"
        Me.lblDesc.Size = New System.Drawing.Size(130, 20)
        Me.lblDesc.TabIndex = 98
        Me.lblDesc.Text = "Description:"
        Me.lblDesc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblName
        '
        Me.lblName.Location = New System.Drawing.Point(9, 11)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(130, 20)
        Me.lblName.TabIndex = 99
        Me.lblName.Text = "Part Name:"
        Me.lblName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblMatFilter
        '
        Me.lblMatFilter.Location = New System.Drawing.Point(18, 16)
        Me.lblMatFilter.Name = "lblMatFilter"
        Me.lblMatFilter.Size = New System.Drawing.Size(130, 20)
        Me.lblMatFilter.TabIndex = 4
        Me.lblMatFilter.Text = "Material Description"
        Me.lblMatFilter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblThickFilter
        '
        Me.lblThickFilter.Location = New System.Drawing.Point(284, 16)
        Me.lblThickFilter.Name = "lblThickFilter"
        Me.lblThickFilter.Size = New System.Drawing.Size(130, 20)
        Me.lblThickFilter.TabIndex = 5
        Me.lblThickFilter.Text = "Thickness"
        Me.lblThickFilter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnUpdate)
        Me.GroupBox1.Controls.Add(Me.cboCode)
        Me.GroupBox1.Controls.Add(Me.lblCodeFilter)
        Me.GroupBox1.Controls.Add(Me.cboThickness)
        Me.GroupBox1.Controls.Add(Me.cboMaterial)
        Me.GroupBox1.Controls.Add(Me.lblThickFilter)
        Me.GroupBox1.Controls.Add(Me.lblMatFilter)
        Me.GroupBox1.Location = New System.Drawing.Point(19, 177)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(420, 125)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Material Code Filters"
        '
        'btnUpdate
        '
        Me.btnUpdate.Location = New System.Drawing.Point(289, 89)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(105, 25)
        Me.btnUpdate.TabIndex = 9
        Me.btnUpdate.Text = "Update"
        Me.btnUpdate.UseVisualStyleBackColor = True
        '
        'cboCode
        '
        Me.cboCode.FormattingEnabled = True
        Me.cboCode.Location = New System.Drawing.Point(21, 89)
        Me.cboCode.Name = "cboCode"
        Me.cboCode.Size = New System.Drawing.Size(250, 21)
        Me.cboCode.TabIndex = 6
        '
        'lblCodeFilter
        '
        Me.lblCodeFilter.Location = New System.Drawing.Point(18, 66)
        Me.lblCodeFilter.Name = "lblCodeFilter"
        Me.lblCodeFilter.Size = New System.Drawing.Size(130, 20)
        Me.lblCodeFilter.TabIndex = 7
        Me.lblCodeFilter.Text = "Material Code"
        Me.lblCodeFilter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboThickness
        '
        Me.cboThickness.FormattingEnabled = True
        Me.cboThickness.Location = New System.Drawing.Point(287, 39)
        Me.cboThickness.Name = "cboThickness"
        Me.cboThickness.Size = New System.Drawing.Size(107, 21)
        Me.cboThickness.TabIndex = 3
        '
        'cboMaterial
        '
        Me.cboMaterial.FormattingEnabled = True
        Me.cboMaterial.Location = New System.Drawing.Point(21, 39)
        Me.cboMaterial.Name = "cboMaterial"
        Me.cboMaterial.Size = New System.Drawing.Size(250, 21)
        Me.cboMaterial.TabIndex = 2
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.txtMatCode)
        Me.Panel3.Controls.Add(Me.lblPartDesc)
        Me.Panel3.Controls.Add(Me.lblPartName)
        Me.Panel3.Location = New System.Drawing.Point(173, 58)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(280, 113)
        Me.Panel3.TabIndex = 4
        '
        'txtMatCode
        '
        Me.txtMatCode.Location = New System.Drawing.Point(16, 75)
        Me.txtMatCode.Name = "txtMatCode"
        Me.txtMatCode.Size = New System.Drawing.Size(244, 20)
        Me.txtMatCode.TabIndex = 1
        '
        'lblPartDesc
        '
        Me.lblPartDesc.Location = New System.Drawing.Point(3, 43)
        Me.lblPartDesc.Name = "lblPartDesc"
        Me.lblPartDesc.Size = New System.Drawing.Size(269, 20)
        Me.lblPartDesc.TabIndex = 95
        Me.lblPartDesc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPartName
        '
        Me.lblPartName.Location = New System.Drawing.Point(3, 11)
        Me.lblPartName.Name = "lblPartName"
        Me.lblPartName.Size = New System.Drawing.Size(269, 20)
        Me.lblPartName.TabIndex = 96
        Me.lblPartName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.Panel1.Controls.Add(Me.GroupBox2)
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Controls.Add(Me.Panel3)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Controls.Add(Me.lblTitle)
        Me.Panel1.Location = New System.Drawing.Point(5, 5)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(456, 560)
        Me.Panel1.TabIndex = 0
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.gvMatCodes)
        Me.GroupBox2.Location = New System.Drawing.Point(19, 319)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(420, 230)
        Me.GroupBox2.TabIndex = 6
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "JalreMex Automation Material Codes"
        '
        'gvMatCodes
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.gvMatCodes.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.gvMatCodes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.gvMatCodes.DefaultCellStyle = DataGridViewCellStyle4
        Me.gvMatCodes.Location = New System.Drawing.Point(6, 19)
        Me.gvMatCodes.Name = "gvMatCodes"
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.gvMatCodes.RowHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.gvMatCodes.Size = New System.Drawing.Size(408, 200)
        Me.gvMatCodes.TabIndex = 4
        '
        'frmmProperties
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Menu
        Me.ClientSize = New System.Drawing.Size(463, 615)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmmProperties"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "mProperties"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.gvMatCodes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnApply As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnClose As Button
    Friend WithEvents lblTitle As Label
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents Panel2 As Panel
    Friend WithEvents lblMatCode As Label
    Friend WithEvents lblDesc As Label
    Friend WithEvents lblName As Label
    Friend WithEvents lblMatFilter As Label
    Friend WithEvents lblThickFilter As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Panel3 As Panel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents cboThickness As ComboBox
    Friend WithEvents cboMaterial As ComboBox
    Friend WithEvents gvMatCodes As DataGridView
    Friend WithEvents txtMatCode As TextBox
    Friend WithEvents lblPartDesc As Label
    Friend WithEvents lblPartName As Label
    Friend WithEvents cboCode As ComboBox
    Friend WithEvents lblCodeFilter As Label
    Friend WithEvents btnUpdate As Button
End Class
