<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class S10F_BELTEVIK_CongNoPhaiThuTheoChungTu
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(S10F_BELTEVIK_CongNoPhaiThuTheoChungTu))
        Me.btnNhan = New System.Windows.Forms.Button
        Me.btnBoQua = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cboMaKH = New sg_Controls.sg_ComboTwoCol
        Me.dtpDenNgay = New sg_Controls.sg_DateTimePicker
        Me.dtpTuNgay = New sg_Controls.sg_DateTimePicker
        Me.txtSoPhieu = New sg_Controls.sg_TextBox
        Me.txtSoHoaDon = New sg_Controls.sg_TextBox
        Me.txtHienThiHD = New sg_Controls.sg_TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'btnF1
        '
        Me.btnF1.Location = New System.Drawing.Point(450, -1)
        Me.btnF1.TabIndex = 9
        '
        'btnF11
        '
        Me.btnF11.Location = New System.Drawing.Point(428, -1)
        Me.btnF11.TabIndex = 10
        '
        'btnESC
        '
        Me.btnESC.Location = New System.Drawing.Point(396, 267)
        Me.btnESC.Size = New System.Drawing.Size(65, 25)
        Me.btnESC.TabIndex = 8
        Me.btnESC.Visible = False
        '
        'btnNhan
        '
        Me.btnNhan.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnNhan.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnNhan.Image = CType(resources.GetObject("btnNhan.Image"), System.Drawing.Image)
        Me.btnNhan.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnNhan.Location = New System.Drawing.Point(13, 267)
        Me.btnNhan.Margin = New System.Windows.Forms.Padding(4)
        Me.btnNhan.Name = "btnNhan"
        Me.btnNhan.Size = New System.Drawing.Size(64, 25)
        Me.btnNhan.TabIndex = 6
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
        Me.btnBoQua.Location = New System.Drawing.Point(78, 267)
        Me.btnBoQua.Margin = New System.Windows.Forms.Padding(4)
        Me.btnBoQua.Name = "btnBoQua"
        Me.btnBoQua.Size = New System.Drawing.Size(64, 25)
        Me.btnBoQua.TabIndex = 7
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
        Me.cboMaKH.aaLabel = "Người mua"
        Me.cboMaKH.aaLabelWidth = 120
        Me.cboMaKH.aaMaxDropDownItems = 6
        Me.cboMaKH.aaSelectIndex = -1
        Me.cboMaKH.aaValueCode = ""
        Me.cboMaKH.aaValueName = ""
        Me.cboMaKH.aaVisibleAddNew = False
        Me.cboMaKH.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cboMaKH.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboMaKH.Location = New System.Drawing.Point(22, 64)
        Me.cboMaKH.Name = "cboMaKH"
        Me.cboMaKH.Size = New System.Drawing.Size(417, 24)
        Me.cboMaKH.TabIndex = 2
        '
        'dtpDenNgay
        '
        Me.dtpDenNgay.aaAcceptNextControl = True
        Me.dtpDenNgay.aaBorderLine = False
        Me.dtpDenNgay.aaForeColorLabel = System.Drawing.Color.Black
        Me.dtpDenNgay.aaLabel = "Đến ngày"
        Me.dtpDenNgay.aaLabelWidth = 120
        Me.dtpDenNgay.aaValue = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.dtpDenNgay.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.dtpDenNgay.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpDenNgay.Location = New System.Drawing.Point(22, 41)
        Me.dtpDenNgay.Name = "dtpDenNgay"
        Me.dtpDenNgay.Size = New System.Drawing.Size(226, 24)
        Me.dtpDenNgay.TabIndex = 1
        '
        'dtpTuNgay
        '
        Me.dtpTuNgay.aaAcceptNextControl = True
        Me.dtpTuNgay.aaBorderLine = False
        Me.dtpTuNgay.aaForeColorLabel = System.Drawing.Color.Black
        Me.dtpTuNgay.aaLabel = "Từ ngày"
        Me.dtpTuNgay.aaLabelWidth = 120
        Me.dtpTuNgay.aaValue = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.dtpTuNgay.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.dtpTuNgay.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpTuNgay.Location = New System.Drawing.Point(22, 18)
        Me.dtpTuNgay.Name = "dtpTuNgay"
        Me.dtpTuNgay.Size = New System.Drawing.Size(226, 24)
        Me.dtpTuNgay.TabIndex = 0
        '
        'txtSoPhieu
        '
        Me.txtSoPhieu.aaAcceptNextControl = True
        Me.txtSoPhieu.aaBorderLine = False
        Me.txtSoPhieu.aaCustomFormat = "##,##0.########"
        Me.txtSoPhieu.aaDecimalPoint = False
        Me.txtSoPhieu.aaFontText = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(163, Byte))
        Me.txtSoPhieu.aaForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSoPhieu.aaForeColorLabel = System.Drawing.Color.Black
        Me.txtSoPhieu.aaFormatThousands = False
        Me.txtSoPhieu.aaLabel = "Số chứng từ"
        Me.txtSoPhieu.aaLabelSize = 10
        Me.txtSoPhieu.aaLabelWidth = 120
        Me.txtSoPhieu.aaMultiline = False
        Me.txtSoPhieu.aaOnlyNumber = False
        Me.txtSoPhieu.aaReadOnly = False
        Me.txtSoPhieu.aaSelectAllFocus = True
        Me.txtSoPhieu.aaText = ""
        Me.txtSoPhieu.aaTextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtSoPhieu.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.txtSoPhieu.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSoPhieu.Location = New System.Drawing.Point(22, 110)
        Me.txtSoPhieu.Name = "txtSoPhieu"
        Me.txtSoPhieu.Size = New System.Drawing.Size(417, 24)
        Me.txtSoPhieu.TabIndex = 4
        '
        'txtSoHoaDon
        '
        Me.txtSoHoaDon.aaAcceptNextControl = True
        Me.txtSoHoaDon.aaBorderLine = False
        Me.txtSoHoaDon.aaCustomFormat = "##,##0.########"
        Me.txtSoHoaDon.aaDecimalPoint = False
        Me.txtSoHoaDon.aaFontText = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(163, Byte))
        Me.txtSoHoaDon.aaForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSoHoaDon.aaForeColorLabel = System.Drawing.Color.Black
        Me.txtSoHoaDon.aaFormatThousands = False
        Me.txtSoHoaDon.aaLabel = "Số hoá đơn"
        Me.txtSoHoaDon.aaLabelSize = 10
        Me.txtSoHoaDon.aaLabelWidth = 120
        Me.txtSoHoaDon.aaMultiline = False
        Me.txtSoHoaDon.aaOnlyNumber = False
        Me.txtSoHoaDon.aaReadOnly = False
        Me.txtSoHoaDon.aaSelectAllFocus = True
        Me.txtSoHoaDon.aaText = ""
        Me.txtSoHoaDon.aaTextAlign = System.Windows.Forms.HorizontalAlignment.Left
        Me.txtSoHoaDon.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.txtSoHoaDon.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSoHoaDon.Location = New System.Drawing.Point(22, 87)
        Me.txtSoHoaDon.Name = "txtSoHoaDon"
        Me.txtSoHoaDon.Size = New System.Drawing.Size(417, 24)
        Me.txtSoHoaDon.TabIndex = 3
        '
        'txtHienThiHD
        '
        Me.txtHienThiHD.aaAcceptNextControl = True
        Me.txtHienThiHD.aaBorderLine = False
        Me.txtHienThiHD.aaCustomFormat = "##,##0.########"
        Me.txtHienThiHD.aaDecimalPoint = False
        Me.txtHienThiHD.aaFontText = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(163, Byte))
        Me.txtHienThiHD.aaForeColor = System.Drawing.SystemColors.WindowText
        Me.txtHienThiHD.aaForeColorLabel = System.Drawing.Color.Black
        Me.txtHienThiHD.aaFormatThousands = False
        Me.txtHienThiHD.aaLabel = "Hiển thị HD đã TT"
        Me.txtHienThiHD.aaLabelSize = 10
        Me.txtHienThiHD.aaLabelWidth = 120
        Me.txtHienThiHD.aaMultiline = False
        Me.txtHienThiHD.aaOnlyNumber = True
        Me.txtHienThiHD.aaReadOnly = False
        Me.txtHienThiHD.aaSelectAllFocus = True
        Me.txtHienThiHD.aaText = "0"
        Me.txtHienThiHD.aaTextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtHienThiHD.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.txtHienThiHD.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtHienThiHD.Location = New System.Drawing.Point(22, 133)
        Me.txtHienThiHD.Name = "txtHienThiHD"
        Me.txtHienThiHD.Size = New System.Drawing.Size(147, 24)
        Me.txtHienThiHD.TabIndex = 5
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(175, 136)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(277, 63)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "0: Không hiện thị hoá đơn đã thanh toán xong" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "1: Hiển thị tất cả hoá đơn"
        '
        'S10F_BELTEVIK_CongNoPhaiThuTheoChungTu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(474, 300)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtHienThiHD)
        Me.Controls.Add(Me.txtSoHoaDon)
        Me.Controls.Add(Me.txtSoPhieu)
        Me.Controls.Add(Me.cboMaKH)
        Me.Controls.Add(Me.dtpDenNgay)
        Me.Controls.Add(Me.dtpTuNgay)
        Me.Controls.Add(Me.btnBoQua)
        Me.Controls.Add(Me.btnNhan)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "S10F_BELTEVIK_CongNoPhaiThuTheoChungTu"
        Me.Text = "DIEU KIEN LOC BAO CAO CONG NO THEO CHUNG TU"
        Me.Controls.SetChildIndex(Me.btnF1, 0)
        Me.Controls.SetChildIndex(Me.btnF11, 0)
        Me.Controls.SetChildIndex(Me.btnESC, 0)
        Me.Controls.SetChildIndex(Me.btnNhan, 0)
        Me.Controls.SetChildIndex(Me.btnBoQua, 0)
        Me.Controls.SetChildIndex(Me.dtpTuNgay, 0)
        Me.Controls.SetChildIndex(Me.dtpDenNgay, 0)
        Me.Controls.SetChildIndex(Me.cboMaKH, 0)
        Me.Controls.SetChildIndex(Me.txtSoPhieu, 0)
        Me.Controls.SetChildIndex(Me.txtSoHoaDon, 0)
        Me.Controls.SetChildIndex(Me.txtHienThiHD, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents btnNhan As System.Windows.Forms.Button
    Public WithEvents btnBoQua As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cboMaKH As sg_Controls.sg_ComboTwoCol
    Friend WithEvents dtpDenNgay As sg_Controls.sg_DateTimePicker
    Friend WithEvents dtpTuNgay As sg_Controls.sg_DateTimePicker
    Friend WithEvents txtSoPhieu As sg_Controls.sg_TextBox
    Friend WithEvents txtSoHoaDon As sg_Controls.sg_TextBox
    Friend WithEvents txtHienThiHD As sg_Controls.sg_TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
