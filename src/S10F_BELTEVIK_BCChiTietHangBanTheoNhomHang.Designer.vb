<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class S10F_BELTEVIK_BCChiTietHangBanTheoNhomHang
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(S10F_BELTEVIK_BCChiTietHangBanTheoNhomHang))
        Me.cboMaKho = New sg_Controls.sg_ComboTwoCol()
        Me.cboMaHang = New sg_Controls.sg_ComboTwoCol()
        Me.cboMaKH = New sg_Controls.sg_ComboTwoCol()
        Me.dtpDenNgay = New sg_Controls.sg_DateTimePicker()
        Me.dtpTuNgay = New sg_Controls.sg_DateTimePicker()
        Me.btnBoQua = New System.Windows.Forms.Button()
        Me.btnNhan = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnF1
        '
        Me.btnF1.Location = New System.Drawing.Point(418, -1)
        '
        'btnF11
        '
        Me.btnF11.Location = New System.Drawing.Point(395, -1)
        '
        'btnESC
        '
        Me.btnESC.Location = New System.Drawing.Point(371, 266)
        Me.btnESC.Visible = False
        '
        'cboMaKho
        '
        Me.cboMaKho.aaAcceptNextControl = True
        Me.cboMaKho.aaBorderLine = False
        Me.cboMaKho.aaCodeWidth = 100
        Me.cboMaKho.aaForeColorLabel = System.Drawing.Color.Black
        Me.cboMaKho.aaLabel = "Kho hàng"
        Me.cboMaKho.aaLabelWidth = 100
        Me.cboMaKho.aaMaxDropDownItems = 6
        Me.cboMaKho.aaSelectIndex = -1
        Me.cboMaKho.aaValueCode = ""
        Me.cboMaKho.aaValueName = ""
        Me.cboMaKho.aaVisibleAddNew = False
        Me.cboMaKho.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cboMaKho.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboMaKho.Location = New System.Drawing.Point(24, 54)
        Me.cboMaKho.Name = "cboMaKho"
        Me.cboMaKho.Size = New System.Drawing.Size(387, 24)
        Me.cboMaKho.TabIndex = 77
        '
        'cboMaHang
        '
        Me.cboMaHang.aaAcceptNextControl = True
        Me.cboMaHang.aaBorderLine = False
        Me.cboMaHang.aaCodeWidth = 100
        Me.cboMaHang.aaForeColorLabel = System.Drawing.Color.Black
        Me.cboMaHang.aaLabel = "Hàng hoá"
        Me.cboMaHang.aaLabelWidth = 100
        Me.cboMaHang.aaMaxDropDownItems = 6
        Me.cboMaHang.aaSelectIndex = -1
        Me.cboMaHang.aaValueCode = ""
        Me.cboMaHang.aaValueName = ""
        Me.cboMaHang.aaVisibleAddNew = False
        Me.cboMaHang.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cboMaHang.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboMaHang.Location = New System.Drawing.Point(24, 77)
        Me.cboMaHang.Name = "cboMaHang"
        Me.cboMaHang.Size = New System.Drawing.Size(387, 24)
        Me.cboMaHang.TabIndex = 78
        '
        'cboMaKH
        '
        Me.cboMaKH.aaAcceptNextControl = True
        Me.cboMaKH.aaBorderLine = False
        Me.cboMaKH.aaCodeWidth = 100
        Me.cboMaKH.aaForeColorLabel = System.Drawing.Color.Black
        Me.cboMaKH.aaLabel = "Người mua"
        Me.cboMaKH.aaLabelWidth = 100
        Me.cboMaKH.aaMaxDropDownItems = 6
        Me.cboMaKH.aaSelectIndex = -1
        Me.cboMaKH.aaValueCode = ""
        Me.cboMaKH.aaValueName = ""
        Me.cboMaKH.aaVisibleAddNew = False
        Me.cboMaKH.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cboMaKH.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboMaKH.Location = New System.Drawing.Point(24, 157)
        Me.cboMaKH.Name = "cboMaKH"
        Me.cboMaKH.Size = New System.Drawing.Size(387, 24)
        Me.cboMaKH.TabIndex = 76
        Me.cboMaKH.Visible = False
        '
        'dtpDenNgay
        '
        Me.dtpDenNgay.aaAcceptNextControl = True
        Me.dtpDenNgay.aaBorderLine = False
        Me.dtpDenNgay.aaForeColorLabel = System.Drawing.Color.Black
        Me.dtpDenNgay.aaLabel = "Đến ngày"
        Me.dtpDenNgay.aaLabelWidth = 100
        Me.dtpDenNgay.aaSeSelectionRange = New System.Windows.Forms.SelectionRange(New Date(2011, 12, 19, 0, 0, 0, 0), New Date(2011, 12, 19, 0, 0, 0, 0))
        Me.dtpDenNgay.aaValue = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.dtpDenNgay.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.dtpDenNgay.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpDenNgay.Location = New System.Drawing.Point(24, 31)
        Me.dtpDenNgay.Name = "dtpDenNgay"
        Me.dtpDenNgay.Size = New System.Drawing.Size(217, 24)
        Me.dtpDenNgay.TabIndex = 75
        '
        'dtpTuNgay
        '
        Me.dtpTuNgay.aaAcceptNextControl = True
        Me.dtpTuNgay.aaBorderLine = False
        Me.dtpTuNgay.aaForeColorLabel = System.Drawing.Color.Black
        Me.dtpTuNgay.aaLabel = "Từ ngày"
        Me.dtpTuNgay.aaLabelWidth = 100
        Me.dtpTuNgay.aaSeSelectionRange = New System.Windows.Forms.SelectionRange(New Date(2011, 12, 19, 0, 0, 0, 0), New Date(2011, 12, 19, 0, 0, 0, 0))
        Me.dtpTuNgay.aaValue = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.dtpTuNgay.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.dtpTuNgay.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpTuNgay.Location = New System.Drawing.Point(24, 8)
        Me.dtpTuNgay.Name = "dtpTuNgay"
        Me.dtpTuNgay.Size = New System.Drawing.Size(217, 24)
        Me.dtpTuNgay.TabIndex = 74
        '
        'btnBoQua
        '
        Me.btnBoQua.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnBoQua.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBoQua.Image = CType(resources.GetObject("btnBoQua.Image"), System.Drawing.Image)
        Me.btnBoQua.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBoQua.Location = New System.Drawing.Point(84, 266)
        Me.btnBoQua.Margin = New System.Windows.Forms.Padding(4)
        Me.btnBoQua.Name = "btnBoQua"
        Me.btnBoQua.Size = New System.Drawing.Size(64, 25)
        Me.btnBoQua.TabIndex = 80
        Me.btnBoQua.Tag = "S,L"
        Me.btnBoQua.Text = "Bỏ qua"
        Me.btnBoQua.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnBoQua.UseVisualStyleBackColor = True
        '
        'btnNhan
        '
        Me.btnNhan.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnNhan.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnNhan.Image = CType(resources.GetObject("btnNhan.Image"), System.Drawing.Image)
        Me.btnNhan.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnNhan.Location = New System.Drawing.Point(19, 266)
        Me.btnNhan.Margin = New System.Windows.Forms.Padding(4)
        Me.btnNhan.Name = "btnNhan"
        Me.btnNhan.Size = New System.Drawing.Size(64, 25)
        Me.btnNhan.TabIndex = 79
        Me.btnNhan.Tag = "S,L"
        Me.btnNhan.Text = "Nhận"
        Me.btnNhan.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnNhan.UseVisualStyleBackColor = True
        '
        'S10F_BELTEVIK_BCChiTietHangBanTheoNhomHang
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(441, 296)
        Me.ControlBox = False
        Me.Controls.Add(Me.cboMaKho)
        Me.Controls.Add(Me.cboMaHang)
        Me.Controls.Add(Me.cboMaKH)
        Me.Controls.Add(Me.dtpDenNgay)
        Me.Controls.Add(Me.dtpTuNgay)
        Me.Controls.Add(Me.btnBoQua)
        Me.Controls.Add(Me.btnNhan)
        Me.Name = "S10F_BELTEVIK_BCChiTietHangBanTheoNhomHang"
        Me.Text = "S10F_BELTEVIK_BCChiTietHangBanTheoNhomHang"
        Me.Controls.SetChildIndex(Me.btnF1, 0)
        Me.Controls.SetChildIndex(Me.btnF11, 0)
        Me.Controls.SetChildIndex(Me.btnESC, 0)
        Me.Controls.SetChildIndex(Me.btnNhan, 0)
        Me.Controls.SetChildIndex(Me.btnBoQua, 0)
        Me.Controls.SetChildIndex(Me.dtpTuNgay, 0)
        Me.Controls.SetChildIndex(Me.dtpDenNgay, 0)
        Me.Controls.SetChildIndex(Me.cboMaKH, 0)
        Me.Controls.SetChildIndex(Me.cboMaHang, 0)
        Me.Controls.SetChildIndex(Me.cboMaKho, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cboMaKho As sg_Controls.sg_ComboTwoCol
    Friend WithEvents cboMaHang As sg_Controls.sg_ComboTwoCol
    Friend WithEvents cboMaKH As sg_Controls.sg_ComboTwoCol
    Friend WithEvents dtpDenNgay As sg_Controls.sg_DateTimePicker
    Friend WithEvents dtpTuNgay As sg_Controls.sg_DateTimePicker
    Public WithEvents btnBoQua As System.Windows.Forms.Button
    Public WithEvents btnNhan As System.Windows.Forms.Button
End Class
