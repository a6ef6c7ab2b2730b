<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class S10F_BCDoanhThuNhomTheoThang
    Inherits sys_InheritsForm.Template_4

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(S10F_BCDoanhThuNhomTheoThang))
        Me.g = New sg_Controls.sg_Grid
        Me.btnF8 = New System.Windows.Forms.Button
        Me.btnF9 = New System.Windows.Forms.Button
        Me.btnF6 = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.numNam02 = New System.Windows.Forms.NumericUpDown
        Me.numThang02 = New System.Windows.Forms.NumericUpDown
        Me.numNam01 = New System.Windows.Forms.NumericUpDown
        Me.numThang01 = New System.Windows.Forms.NumericUpDown
        CType(Me.g, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.numNam02, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numThang02, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numNam01, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numThang01, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'g
        '
        Me.g.aaColNotNull = ""
        Me.g.AllowEditing = False
        Me.g.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.g.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle
        Me.g.ColumnInfo = resources.GetString("g.ColumnInfo")
        Me.g.ExtendLastCol = True
        Me.g.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.g.Location = New System.Drawing.Point(5, 62)
        Me.g.Name = "g"
        Me.g.Rows.DefaultSize = 20
        Me.g.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.g.Size = New System.Drawing.Size(775, 463)
        Me.g.StyleInfo = resources.GetString("g.StyleInfo")
        Me.g.TabIndex = 77
        '
        'btnF8
        '
        Me.btnF8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnF8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnF8.Image = CType(resources.GetObject("btnF8.Image"), System.Drawing.Image)
        Me.btnF8.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnF8.Location = New System.Drawing.Point(590, 532)
        Me.btnF8.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnF8.Name = "btnF8"
        Me.btnF8.Size = New System.Drawing.Size(54, 25)
        Me.btnF8.TabIndex = 79
        Me.btnF8.Tag = "S"
        Me.btnF8.Text = "Export"
        Me.btnF8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnF8.UseVisualStyleBackColor = True
        '
        'btnF9
        '
        Me.btnF9.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnF9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnF9.Image = CType(resources.GetObject("btnF9.Image"), System.Drawing.Image)
        Me.btnF9.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnF9.Location = New System.Drawing.Point(645, 532)
        Me.btnF9.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnF9.Name = "btnF9"
        Me.btnF9.Size = New System.Drawing.Size(54, 25)
        Me.btnF9.TabIndex = 80
        Me.btnF9.Tag = "S"
        Me.btnF9.Text = "In ấn"
        Me.btnF9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnF9.UseVisualStyleBackColor = True
        Me.btnF9.Visible = False
        '
        'btnF6
        '
        Me.btnF6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnF6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnF6.Image = CType(resources.GetObject("btnF6.Image"), System.Drawing.Image)
        Me.btnF6.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnF6.Location = New System.Drawing.Point(515, 532)
        Me.btnF6.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnF6.Name = "btnF6"
        Me.btnF6.Size = New System.Drawing.Size(59, 25)
        Me.btnF6.TabIndex = 78
        Me.btnF6.Tag = "S"
        Me.btnF6.Text = "Tìm"
        Me.btnF6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnF6.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.numNam02)
        Me.GroupBox1.Controls.Add(Me.numThang02)
        Me.GroupBox1.Controls.Add(Me.numNam01)
        Me.GroupBox1.Controls.Add(Me.numThang01)
        Me.GroupBox1.Location = New System.Drawing.Point(12, -1)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(385, 57)
        Me.GroupBox1.TabIndex = 81
        Me.GroupBox1.TabStop = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(232, 36)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(60, 16)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Đến năm"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(232, 14)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(67, 16)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Đến tháng"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 36)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(53, 16)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Từ năm"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(60, 16)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Từ tháng"
        '
        'numNam02
        '
        Me.numNam02.Location = New System.Drawing.Point(304, 34)
        Me.numNam02.Maximum = New Decimal(New Integer() {2100, 0, 0, 0})
        Me.numNam02.Minimum = New Decimal(New Integer() {2011, 0, 0, 0})
        Me.numNam02.Name = "numNam02"
        Me.numNam02.Size = New System.Drawing.Size(75, 22)
        Me.numNam02.TabIndex = 3
        Me.numNam02.Value = New Decimal(New Integer() {2011, 0, 0, 0})
        '
        'numThang02
        '
        Me.numThang02.Location = New System.Drawing.Point(304, 10)
        Me.numThang02.Maximum = New Decimal(New Integer() {12, 0, 0, 0})
        Me.numThang02.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numThang02.Name = "numThang02"
        Me.numThang02.Size = New System.Drawing.Size(75, 22)
        Me.numThang02.TabIndex = 2
        Me.numThang02.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'numNam01
        '
        Me.numNam01.Location = New System.Drawing.Point(81, 34)
        Me.numNam01.Maximum = New Decimal(New Integer() {2100, 0, 0, 0})
        Me.numNam01.Minimum = New Decimal(New Integer() {2011, 0, 0, 0})
        Me.numNam01.Name = "numNam01"
        Me.numNam01.Size = New System.Drawing.Size(75, 22)
        Me.numNam01.TabIndex = 1
        Me.numNam01.Value = New Decimal(New Integer() {2011, 0, 0, 0})
        '
        'numThang01
        '
        Me.numThang01.Location = New System.Drawing.Point(81, 10)
        Me.numThang01.Maximum = New Decimal(New Integer() {12, 0, 0, 0})
        Me.numThang01.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numThang01.Name = "numThang01"
        Me.numThang01.Size = New System.Drawing.Size(75, 22)
        Me.numThang01.TabIndex = 0
        Me.numThang01.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'S10F_BCDoanhThuNhomTheoThang
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 562)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.g)
        Me.Controls.Add(Me.btnF8)
        Me.Controls.Add(Me.btnF9)
        Me.Controls.Add(Me.btnF6)
        Me.Name = "S10F_BCDoanhThuNhomTheoThang"
        Me.Text = "S10F_BCDoanhThuNhomTheoThang"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.Controls.SetChildIndex(Me.btnF1, 0)
        Me.Controls.SetChildIndex(Me.btnF11, 0)
        Me.Controls.SetChildIndex(Me.btnESC, 0)
        Me.Controls.SetChildIndex(Me.btnF6, 0)
        Me.Controls.SetChildIndex(Me.btnF9, 0)
        Me.Controls.SetChildIndex(Me.btnF8, 0)
        Me.Controls.SetChildIndex(Me.g, 0)
        Me.Controls.SetChildIndex(Me.GroupBox1, 0)
        CType(Me.g, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.numNam02, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numThang02, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numNam01, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numThang01, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents g As sg_Controls.sg_Grid
    Public WithEvents btnF8 As System.Windows.Forms.Button
    Public WithEvents btnF9 As System.Windows.Forms.Button
    Public WithEvents btnF6 As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents numNam01 As System.Windows.Forms.NumericUpDown
    Friend WithEvents numThang01 As System.Windows.Forms.NumericUpDown
    Friend WithEvents numNam02 As System.Windows.Forms.NumericUpDown
    Friend WithEvents numThang02 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
