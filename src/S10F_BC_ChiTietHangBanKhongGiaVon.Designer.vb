<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class S10F_BC_ChiTietHangBanKhongGiaVon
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(S10F_BC_ChiTietHangBanKhongGiaVon))
        Me.g = New sg_Controls.sg_Grid
        Me.btnF8 = New System.Windows.Forms.Button
        Me.btnF6 = New System.Windows.Forms.Button
        Me.btnF9 = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.g, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnF1
        '
        Me.btnF1.TabIndex = 7
        '
        'btnF11
        '
        Me.btnF11.TabIndex = 8
        '
        'btnESC
        '
        Me.btnESC.TabIndex = 6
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
        Me.g.Location = New System.Drawing.Point(4, 6)
        Me.g.Name = "g"
        Me.g.Rows.DefaultSize = 20
        Me.g.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.g.Size = New System.Drawing.Size(775, 521)
        Me.g.StyleInfo = resources.GetString("g.StyleInfo")
        Me.g.TabIndex = 0
        '
        'btnF8
        '
        Me.btnF8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnF8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnF8.Image = CType(resources.GetObject("btnF8.Image"), System.Drawing.Image)
        Me.btnF8.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnF8.Location = New System.Drawing.Point(589, 532)
        Me.btnF8.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnF8.Name = "btnF8"
        Me.btnF8.Size = New System.Drawing.Size(54, 25)
        Me.btnF8.TabIndex = 4
        Me.btnF8.Tag = "S"
        Me.btnF8.Text = "Export"
        Me.btnF8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolTip1.SetToolTip(Me.btnF8, "F8")
        Me.btnF8.UseVisualStyleBackColor = True
        '
        'btnF6
        '
        Me.btnF6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnF6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnF6.Image = CType(resources.GetObject("btnF6.Image"), System.Drawing.Image)
        Me.btnF6.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnF6.Location = New System.Drawing.Point(514, 532)
        Me.btnF6.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnF6.Name = "btnF6"
        Me.btnF6.Size = New System.Drawing.Size(59, 25)
        Me.btnF6.TabIndex = 1
        Me.btnF6.Tag = "S"
        Me.btnF6.Text = "Tìm"
        Me.btnF6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolTip1.SetToolTip(Me.btnF6, "F6")
        Me.btnF6.UseVisualStyleBackColor = True
        '
        'btnF9
        '
        Me.btnF9.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnF9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnF9.Image = CType(resources.GetObject("btnF9.Image"), System.Drawing.Image)
        Me.btnF9.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnF9.Location = New System.Drawing.Point(644, 532)
        Me.btnF9.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnF9.Name = "btnF9"
        Me.btnF9.Size = New System.Drawing.Size(54, 25)
        Me.btnF9.TabIndex = 5
        Me.btnF9.Tag = "S"
        Me.btnF9.Text = "In ấn"
        Me.btnF9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolTip1.SetToolTip(Me.btnF9, "F9")
        Me.btnF9.UseVisualStyleBackColor = True
        '
        'S10F_BC_ChiTietHangBanKhongGiaVon
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 562)
        Me.Controls.Add(Me.g)
        Me.Controls.Add(Me.btnF8)
        Me.Controls.Add(Me.btnF9)
        Me.Controls.Add(Me.btnF6)
        Me.Name = "S10F_BC_ChiTietHangBanKhongGiaVon"
        Me.Text = "BAO CAO CHI TIET HANG BAN KHONG GIA VON"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.Controls.SetChildIndex(Me.btnF6, 0)
        Me.Controls.SetChildIndex(Me.btnF9, 0)
        Me.Controls.SetChildIndex(Me.btnF8, 0)
        Me.Controls.SetChildIndex(Me.btnF1, 0)
        Me.Controls.SetChildIndex(Me.btnF11, 0)
        Me.Controls.SetChildIndex(Me.btnESC, 0)
        Me.Controls.SetChildIndex(Me.g, 0)
        CType(Me.g, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents g As sg_Controls.sg_Grid
    Public WithEvents btnF8 As System.Windows.Forms.Button
    Public WithEvents btnF6 As System.Windows.Forms.Button
    Public WithEvents btnF9 As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
