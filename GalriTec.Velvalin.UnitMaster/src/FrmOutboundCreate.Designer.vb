<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmOutboundCreate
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
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.btnCreate = New System.Windows.Forms.Button()
        Me.dgvInputs = New System.Windows.Forms.DataGridView()
        Me.FieldName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FieldValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.oskbPassword = New RenleTro.OnScreenKeyboardButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblMachineCenter = New System.Windows.Forms.Label()
        Me.cbType = New System.Windows.Forms.ComboBox()
        Me.lblType = New System.Windows.Forms.Label()
        Me.lblFG = New System.Windows.Forms.Label()
        Me.chkFG = New System.Windows.Forms.CheckBox()
        Me.btnEditFGData = New System.Windows.Forms.Button()
        Me.chkEdgePrep = New System.Windows.Forms.CheckBox()
        Me.lblEdgePrep = New System.Windows.Forms.Label()
        Me.chkFIL = New System.Windows.Forms.CheckBox()
        Me.lblFIL = New System.Windows.Forms.Label()
        CType(Me.dgvInputs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnCreate
        '
        Me.btnCreate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCreate.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.btnCreate.Location = New System.Drawing.Point(22, 491)
        Me.btnCreate.Margin = New System.Windows.Forms.Padding(2)
        Me.btnCreate.Name = "btnCreate"
        Me.btnCreate.Size = New System.Drawing.Size(203, 44)
        Me.btnCreate.TabIndex = 10
        Me.btnCreate.Text = "Create Unit Master Tile"
        Me.btnCreate.UseVisualStyleBackColor = True
        '
        'dgvInputs
        '
        Me.dgvInputs.AllowUserToResizeColumns = False
        Me.dgvInputs.AllowUserToResizeRows = False
        Me.dgvInputs.BackgroundColor = System.Drawing.SystemColors.Control
        Me.dgvInputs.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvInputs.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.dgvInputs.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvInputs.ColumnHeadersVisible = False
        Me.dgvInputs.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.FieldName, Me.FieldValue})
        Me.dgvInputs.Location = New System.Drawing.Point(27, 38)
        Me.dgvInputs.Margin = New System.Windows.Forms.Padding(2)
        Me.dgvInputs.MultiSelect = False
        Me.dgvInputs.Name = "dgvInputs"
        Me.dgvInputs.RowHeadersVisible = False
        Me.dgvInputs.RowHeadersWidth = 51
        Me.dgvInputs.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgvInputs.RowTemplate.Height = 40
        Me.dgvInputs.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgvInputs.Size = New System.Drawing.Size(500, 369)
        Me.dgvInputs.TabIndex = 1
        '
        'FieldName
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.Padding = New System.Windows.Forms.Padding(0, 0, 10, 0)
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.Color.Black
        Me.FieldName.DefaultCellStyle = DataGridViewCellStyle3
        Me.FieldName.FillWeight = 175.0!
        Me.FieldName.HeaderText = ""
        Me.FieldName.MinimumWidth = 175
        Me.FieldName.Name = "FieldName"
        Me.FieldName.ReadOnly = True
        Me.FieldName.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.FieldName.Width = 175
        '
        'FieldValue
        '
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.Color.Black
        Me.FieldValue.DefaultCellStyle = DataGridViewCellStyle4
        Me.FieldValue.FillWeight = 310.0!
        Me.FieldValue.HeaderText = ""
        Me.FieldValue.MinimumWidth = 310
        Me.FieldValue.Name = "FieldValue"
        Me.FieldValue.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.FieldValue.Width = 310
        '
        'oskbPassword
        '
        Me.oskbPassword.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.oskbPassword.FocusControl = Me.oskbPassword
        Me.oskbPassword.Location = New System.Drawing.Point(237, 491)
        Me.oskbPassword.Margin = New System.Windows.Forms.Padding(4)
        Me.oskbPassword.Name = "oskbPassword"
        Me.oskbPassword.Size = New System.Drawing.Size(50, 44)
        Me.oskbPassword.TabIndex = 185
        Me.oskbPassword.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!)
        Me.Label1.Location = New System.Drawing.Point(58, 7)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(232, 25)
        Me.Label1.TabIndex = 186
        Me.Label1.Text = "Process/Machine Center:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblMachineCenter
        '
        Me.lblMachineCenter.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!)
        Me.lblMachineCenter.Location = New System.Drawing.Point(306, 7)
        Me.lblMachineCenter.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblMachineCenter.Name = "lblMachineCenter"
        Me.lblMachineCenter.Size = New System.Drawing.Size(195, 29)
        Me.lblMachineCenter.TabIndex = 187
        Me.lblMachineCenter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbType
        '
        Me.cbType.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cbType.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!)
        Me.cbType.FormattingEnabled = True
        Me.cbType.Items.AddRange(New Object() {"Vendor", "Rough Trim", "Rough Rip", "SBCDT", "Patching/Filling", "Fill", "Core Material"})
        Me.cbType.Location = New System.Drawing.Point(152, 416)
        Me.cbType.Margin = New System.Windows.Forms.Padding(2)
        Me.cbType.Name = "cbType"
        Me.cbType.Size = New System.Drawing.Size(183, 33)
        Me.cbType.TabIndex = 192
        '
        'lblType
        '
        Me.lblType.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblType.AutoSize = True
        Me.lblType.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!)
        Me.lblType.Location = New System.Drawing.Point(27, 419)
        Me.lblType.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(121, 25)
        Me.lblType.TabIndex = 193
        Me.lblType.Text = "Input Type:"
        Me.lblType.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblFG
        '
        Me.lblFG.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblFG.AutoSize = True
        Me.lblFG.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!)
        Me.lblFG.Location = New System.Drawing.Point(356, 419)
        Me.lblFG.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblFG.Name = "lblFG"
        Me.lblFG.Size = New System.Drawing.Size(145, 25)
        Me.lblFG.TabIndex = 194
        Me.lblFG.Text = "Finished Goods"
        Me.lblFG.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblFG.Visible = False
        '
        'chkFG
        '
        Me.chkFG.AutoSize = True
        Me.chkFG.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkFG.Location = New System.Drawing.Point(509, 427)
        Me.chkFG.Name = "chkFG"
        Me.chkFG.Size = New System.Drawing.Size(15, 14)
        Me.chkFG.TabIndex = 195
        Me.chkFG.UseVisualStyleBackColor = True
        Me.chkFG.Visible = False
        '
        'btnEditFGData
        '
        Me.btnEditFGData.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnEditFGData.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.btnEditFGData.Location = New System.Drawing.Point(309, 491)
        Me.btnEditFGData.Margin = New System.Windows.Forms.Padding(2)
        Me.btnEditFGData.Name = "btnEditFGData"
        Me.btnEditFGData.Size = New System.Drawing.Size(203, 44)
        Me.btnEditFGData.TabIndex = 196
        Me.btnEditFGData.Text = "Edit FG Data"
        Me.btnEditFGData.UseVisualStyleBackColor = True
        Me.btnEditFGData.Visible = False
        '
        'chkEdgePrep
        '
        Me.chkEdgePrep.AutoSize = True
        Me.chkEdgePrep.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEdgePrep.Location = New System.Drawing.Point(509, 463)
        Me.chkEdgePrep.Name = "chkEdgePrep"
        Me.chkEdgePrep.Size = New System.Drawing.Size(15, 14)
        Me.chkEdgePrep.TabIndex = 198
        Me.chkEdgePrep.UseVisualStyleBackColor = True
        Me.chkEdgePrep.Visible = False
        '
        'lblEdgePrep
        '
        Me.lblEdgePrep.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblEdgePrep.AutoSize = True
        Me.lblEdgePrep.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!)
        Me.lblEdgePrep.Location = New System.Drawing.Point(391, 455)
        Me.lblEdgePrep.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblEdgePrep.Name = "lblEdgePrep"
        Me.lblEdgePrep.Size = New System.Drawing.Size(110, 25)
        Me.lblEdgePrep.TabIndex = 197
        Me.lblEdgePrep.Text = "Edge Prep"
        Me.lblEdgePrep.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblEdgePrep.Visible = False
        '
        'chkFIL
        '
        Me.chkFIL.AutoSize = True
        Me.chkFIL.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkFIL.Location = New System.Drawing.Point(333, 463)
        Me.chkFIL.Name = "chkFIL"
        Me.chkFIL.Size = New System.Drawing.Size(15, 14)
        Me.chkFIL.TabIndex = 200
        Me.chkFIL.UseVisualStyleBackColor = True
        Me.chkFIL.Visible = False
        '
        'lblFIL
        '
        Me.lblFIL.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblFIL.AutoSize = True
        Me.lblFIL.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!)
        Me.lblFIL.Location = New System.Drawing.Point(282, 455)
        Me.lblFIL.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblFIL.Name = "lblFIL"
        Me.lblFIL.Size = New System.Drawing.Size(46, 25)
        Me.lblFIL.TabIndex = 199
        Me.lblFIL.Text = "FIL"
        Me.lblFIL.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblFIL.Visible = False
        '
        'FrmOutboundCreate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(538, 541)
        Me.Controls.Add(Me.chkFIL)
        Me.Controls.Add(Me.lblFIL)
        Me.Controls.Add(Me.chkEdgePrep)
        Me.Controls.Add(Me.lblEdgePrep)
        Me.Controls.Add(Me.btnEditFGData)
        Me.Controls.Add(Me.chkFG)
        Me.Controls.Add(Me.lblFG)
        Me.Controls.Add(Me.lblType)
        Me.Controls.Add(Me.cbType)
        Me.Controls.Add(Me.lblMachineCenter)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.oskbPassword)
        Me.Controls.Add(Me.dgvInputs)
        Me.Controls.Add(Me.btnCreate)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "FrmOutboundCreate"
        Me.Text = "Create Unit Master Tile"
        CType(Me.dgvInputs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnCreate As Button
    Friend WithEvents dgvInputs As DataGridView
    Friend WithEvents oskbPassword As RenleTro.OnScreenKeyboardButton
    Friend WithEvents Label1 As Label
    Friend WithEvents lblMachineCenter As Label
    Friend WithEvents cbType As ComboBox
    Friend WithEvents lblType As Label
    Friend WithEvents FieldName As DataGridViewTextBoxColumn
    Friend WithEvents FieldValue As DataGridViewTextBoxColumn
    Friend WithEvents lblFG As Label
    Friend WithEvents chkFG As CheckBox
    Friend WithEvents btnEditFGData As Button
    Friend WithEvents chkEdgePrep As CheckBox
    Friend WithEvents lblEdgePrep As Label
    Friend WithEvents chkFIL As CheckBox
    Friend WithEvents lblFIL As Label
End Class
