<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class S10F_BELTEVIK_TinhHinhTH_DonHangMua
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(S10F_BELTEVIK_TinhHinhTH_DonHangMua))
        Me.btnNhan = New System.Windows.Forms.Button
        Me.btnBoQua = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cboMaKH = New sg_Controls.sg_ComboTwoCol
        Me.dtpDenNgay = New sg_Controls.sg_DateTimePicker
        Me.dtpTuNgay = New sg_Controls.sg_DateTimePicker
        Me.txtMaDDH = New sg_Controls.sg_TextBox
        Me.cboHangHoa = New sg_Controls.sg_ComboTwoCol
        Me.SuspendLayout()
        '
        'btnF1
        '
        Me.btnF1.Location = New System.Drawing.Point(427, -1)
        Me.btnF1.TabIndex = 8
        '
        'btnF11
        '
        Me.btnF11.Location = New System.Drawing.Point(405, -1)
        Me.btnF11.TabIndex = 9
        '
        'btnESC
        '
        Me.btnESC.Location = New System.Drawing.Point(373, 231)
        Me.btnESC.Size = New System.Drawing.Size(65, 25)
        Me.btnESC.TabIndex = 7
        Me.btnESC.Visible = False
        '
        'btnNhan
        '
        Me.btnNhan.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnNhan.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnNhan.Image = CType(resources.GetObject("btnNhan.Image"), System.Drawing.Image)
        Me.btnNhan.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnNhan.Location = New System.Drawing.Point(13, 231)
        Me.btnNhan.Margin = New System.Windows.Forms.Padding(4)
        Me.btnNhan.Name = "btnNhan"
        Me.btnNhan.Size = New System.Drawing.Size(64, 25)
        Me.btnNhan.TabIndex = 5
        Me.btnNhan.Tag = "S,L"
        Me.btnNhan.Text = "Nhận"
        Me.btnNhan.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolTip1.SetToolTip(Me.btnNhan, "Ctrl+N")
        Me.btnNhan.UseVisualStyleBackColor = True
        '
        'btnBoQua
        '
        Me.btnBoQua.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnBoQua.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBoQua.Image = CType(resources.GetObject("btnBoQua.Image"), System.Drawing.Image)
        Me.btnBoQua.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBoQua.Location = New System.Drawing.Point(78, 231)
        Me.btnBoQua.Margin = New System.Windows.Forms.Padding(4)
        Me.btnBoQua.Name = "btnBoQua"
        Me.btnBoQua.Size = New System.Drawing.Size(64, 25)
        Me.btnBoQua.TabIndex = 6
        Me.btnBoQua.Tag = "S,L"
        Me.btnBoQua.Text = "Bỏ qua"
        Me.btnBoQua.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolTip1.SetToolTip(Me.btnBoQua, "Esc")
        Me.btnBoQua.UseVisualStyleBackColor = True
        '
        'cboMaKH
        '
        Me.cboMaKH.aaAcceptNextControl = True
        Me.cboMaKH.aaBorderLine = False
        Me.cboMaKH.aaCodeWidth = 100
        Me.cboMaKH.aaForeColorLabel = System.Drawing.Color.Black
        Me.cboMaKH.aaLabel = "Nhà cung cấp"
        Me.cboMaKH.aaLabelWidth = 100
        Me.cboMaKH.aaMaxDropDownItems = 6
        Me.cboMaKH.aaSelectIndex = -1
        Me.cboMaKH.aaValueCode = ""
        Me.cboMaKH.aaValueName = ""
        Me.cboMaKH.aaVisibleAddNew = False
        Me.cboMaKH.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cboMaKH.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboMaKH.Location = New System.Drawing.Point(28, 64)
        Me.cboMaKH.Name = "cboMaKH"
        Me.cboMaKH.Size = New System.Drawing.Size(387, 24)
        Me.cboMaKH.TabIndex = 2
        '
        'dtpDenNgay
        '
        Me.dtpDenNgay.aaAcceptNextControl = True
        Me.dtpDenNgay.aaBorderLine = False
        Me.dtpDenNgay.aaForeColorLabel = System.Drawing.Color.Black
        Me.dtpDenNgay.aaLabel = "Đến ngày"
        Me.dtpDenNgay.aaLabelWidth = 100
        Me.dtpDenNgay.aaValue = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.dtpDenNgay.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.dtpDenNgay.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpDenNgay.Location = New System.Drawing.Point(28, 41)
        Me.dtpDenNgay.Name = "dtpDenNgay"
        Me.dtpDenNgay.Size = New System.Drawing.Size(217, 24)
        Me.dtpDenNgay.TabIndex = 1
        '
        'dtpTuNgay
        '
        Me.dtpTuNgay.aaAcceptNextControl = True
        Me.dtpTuNgay.aaBorderLine = False
        Me.dtpTuNgay.aaForeColorLabel = System.Drawing.Color.Black
        Me.dtpTuNgay.aaLabel = "Từ ngày"
        Me.dtpTuNgay.aaLabelWidth = 100
        Me.dtpTuNgay.aaValue = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.dtpTuNgay.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.dtpTuNgay.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpTuNgay.Location = New System.Drawing.Point(28, 18)
        Me.dtpTuNgay.Name = "dtpTuNgay"
        Me.dtpTuNgay.Size = New System.Drawing.Size(217, 24)
        Me.dtpTuNgay.TabIndex = 0
        '
        'txtMaDDH
        '
        Me.txtMaDDH.aaAcceptNextControl = True
        Me.txtMaDDH.aaBorderLine = False
        Me.txtMaDDH.aaCustomFormat = "##,##0.########"
        Me.txtMaDDH.aaDecimalPoint = False
        Me.txtMaDDH.aaFontText = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(163, Byte))
        Me.txtMaDDH.aaForeColor = System.Drawing.SystemColors.WindowText
        Me.txtMaDDH.aaForeColorLabel = System.Drawing.Color.Black
        Me.txtMaDDH.aaFormatThousands = False
        Me.txtMaDDH.aaLabel = "Mã hợp đồng"
        Me.txtMaDDH.aaLabelSize = 10
        Me.txtMaDDH.aaLabelWidth = 100
        Me.txtMaDDH.aaMultiline = False
        Me.txtMaDDH.aaOnlyNumber = False
        Me.txtMaDDH.aaReadOnly = False
        Me.txtMaDDH.aaSelectAllFocus = True
        Me.txtMaDDH.aaText = ""
        Me.txtMaDDH.aaTextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtMaDDH.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.txtMaDDH.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMaDDH.Location = New System.Drawing.Point(28, 87)
        Me.txtMaDDH.Name = "txtMaDDH"
        Me.txtMaDDH.Size = New System.Drawing.Size(387, 24)
        Me.txtMaDDH.TabIndex = 3
        '
        'cboHangHoa
        '
        Me.cboHangHoa.aaAcceptNextControl = True
        Me.cboHangHoa.aaBorderLine = False
        Me.cboHangHoa.aaCodeWidth = 100
        Me.cboHangHoa.aaForeColorLabel = System.Drawing.Color.Black
        Me.cboHangHoa.aaLabel = "Hàng hoá"
        Me.cboHangHoa.aaLabelWidth = 100
        Me.cboHangHoa.aaMaxDropDownItems = 6
        Me.cboHangHoa.aaSelectIndex = -1
        Me.cboHangHoa.aaValueCode = ""
        Me.cboHangHoa.aaValueName = ""
        Me.cboHangHoa.aaVisibleAddNew = False
        Me.cboHangHoa.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cboHangHoa.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboHangHoa.Location = New System.Drawing.Point(28, 110)
        Me.cboHangHoa.Name = "cboHangHoa"
        Me.cboHangHoa.Size = New System.Drawing.Size(387, 24)
        Me.cboHangHoa.TabIndex = 4
        '
        'S10F_BELTEVIK_TinhHinhTH_DonHangMua
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(451, 264)
        Me.ControlBox = False
        Me.Controls.Add(Me.cboHangHoa)
        Me.Controls.Add(Me.txtMaDDH)
        Me.Controls.Add(Me.cboMaKH)
        Me.Controls.Add(Me.dtpDenNgay)
        Me.Controls.Add(Me.dtpTuNgay)
        Me.Controls.Add(Me.btnBoQua)
        Me.Controls.Add(Me.btnNhan)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "S10F_BELTEVIK_TinhHinhTH_DonHangMua"
        Me.Text = "DIEU KIEN LOC TINH HINH THUC HIEN DON HANG MUA"
        Me.Controls.SetChildIndex(Me.btnF1, 0)
        Me.Controls.SetChildIndex(Me.btnF11, 0)
        Me.Controls.SetChildIndex(Me.btnESC, 0)
        Me.Controls.SetChildIndex(Me.btnNhan, 0)
        Me.Controls.SetChildIndex(Me.btnBoQua, 0)
        Me.Controls.SetChildIndex(Me.dtpTuNgay, 0)
        Me.Controls.SetChildIndex(Me.dtpDenNgay, 0)
        Me.Controls.SetChildIndex(Me.cboMaKH, 0)
        Me.Controls.SetChildIndex(Me.txtMaDDH, 0)
        Me.Controls.SetChildIndex(Me.cboHangHoa, 0)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents btnNhan As System.Windows.Forms.Button
    Public WithEvents btnBoQua As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cboMaKH As sg_Controls.sg_ComboTwoCol
    Friend WithEvents dtpDenNgay As sg_Controls.sg_DateTimePicker
    Friend WithEvents dtpTuNgay As sg_Controls.sg_DateTimePicker
    Friend WithEvents txtMaDDH As sg_Controls.sg_TextBox
    Friend WithEvents cboHangHoa As sg_Controls.sg_ComboTwoCol
End Class
