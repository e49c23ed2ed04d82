<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmFGOutboundDetails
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
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.dgvInputs = New System.Windows.Forms.DataGridView()
        Me.oskbPassword = New RenleTro.OnScreenKeyboardButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblLabelNum = New System.Windows.Forms.Label()
        Me.btnSubmit = New System.Windows.Forms.Button()
        Me.colLength = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPieces = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colLF = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.dgvInputs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgvInputs
        '
        Me.dgvInputs.AllowUserToOrderColumns = True
        Me.dgvInputs.AllowUserToResizeColumns = False
        Me.dgvInputs.AllowUserToResizeRows = False
        Me.dgvInputs.BackgroundColor = System.Drawing.SystemColors.Control
        Me.dgvInputs.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Segoe UI", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvInputs.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.dgvInputs.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvInputs.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colLength, Me.colPieces, Me.colLF})
        Me.dgvInputs.Location = New System.Drawing.Point(11, 38)
        Me.dgvInputs.Margin = New System.Windows.Forms.Padding(2)
        Me.dgvInputs.MultiSelect = False
        Me.dgvInputs.Name = "dgvInputs"
        Me.dgvInputs.RowHeadersVisible = False
        Me.dgvInputs.RowHeadersWidth = 51
        Me.dgvInputs.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgvInputs.RowTemplate.Height = 40
        Me.dgvInputs.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgvInputs.Size = New System.Drawing.Size(516, 432)
        Me.dgvInputs.TabIndex = 1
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
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 15.0!)
        Me.Label1.Location = New System.Drawing.Point(42, 9)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(227, 25)
        Me.Label1.TabIndex = 186
        Me.Label1.Text = "Number of Lines Produced:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblLabelNum
        '
        Me.lblLabelNum.Font = New System.Drawing.Font("Segoe UI", 15.0!)
        Me.lblLabelNum.Location = New System.Drawing.Point(273, 7)
        Me.lblLabelNum.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblLabelNum.Name = "lblLabelNum"
        Me.lblLabelNum.Size = New System.Drawing.Size(195, 29)
        Me.lblLabelNum.TabIndex = 187
        Me.lblLabelNum.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnSubmit
        '
        Me.btnSubmit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSubmit.Font = New System.Drawing.Font("Segoe UI", 12.0!)
        Me.btnSubmit.Location = New System.Drawing.Point(22, 491)
        Me.btnSubmit.Margin = New System.Windows.Forms.Padding(2)
        Me.btnSubmit.Name = "btnSubmit"
        Me.btnSubmit.Size = New System.Drawing.Size(203, 44)
        Me.btnSubmit.TabIndex = 10
        Me.btnSubmit.Text = "Create Label(s)/Submit"
        Me.btnSubmit.UseVisualStyleBackColor = True
        '
        'colLength
        '
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Segoe UI", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.Padding = New System.Windows.Forms.Padding(0, 0, 10, 0)
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.Color.Black
        Me.colLength.DefaultCellStyle = DataGridViewCellStyle8
        Me.colLength.FillWeight = 200.0!
        Me.colLength.HeaderText = "Length"
        Me.colLength.MinimumWidth = 200
        Me.colLength.Name = "colLength"
        Me.colLength.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colLength.Width = 200
        '
        'colPieces
        '
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Segoe UI", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.Color.Black
        Me.colPieces.DefaultCellStyle = DataGridViewCellStyle9
        Me.colPieces.FillWeight = 150.0!
        Me.colPieces.HeaderText = "Pieces"
        Me.colPieces.MinimumWidth = 150
        Me.colPieces.Name = "colPieces"
        Me.colPieces.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colPieces.Width = 150
        '
        'colLF
        '
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Segoe UI", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.colLF.DefaultCellStyle = DataGridViewCellStyle10
        Me.colLF.FillWeight = 150.0!
        Me.colLF.HeaderText = "Lineal Feet"
        Me.colLF.MinimumWidth = 150
        Me.colLF.Name = "colLF"
        Me.colLF.ReadOnly = True
        Me.colLF.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colLF.Width = 150
        '
        'FrmFGOutboundDetails
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(538, 541)
        Me.Controls.Add(Me.lblLabelNum)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.oskbPassword)
        Me.Controls.Add(Me.dgvInputs)
        Me.Controls.Add(Me.btnSubmit)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "FrmFGOutboundDetails"
        Me.Text = "Inventory - Production Output"
        CType(Me.dgvInputs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgvInputs As DataGridView
    Friend WithEvents oskbPassword As RenleTro.OnScreenKeyboardButton
    Friend WithEvents Label1 As Label
    Friend WithEvents lblLabelNum As Label
    Friend WithEvents btnSubmit As Button
    Friend WithEvents colLength As DataGridViewTextBoxColumn
    Friend WithEvents colPieces As DataGridViewTextBoxColumn
    Friend WithEvents colLF As DataGridViewTextBoxColumn
End Class
