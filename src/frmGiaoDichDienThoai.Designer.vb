Partial Class frmGiaoDichDienThoai
   Inherits System.Windows.Forms.Form

   'Form overrides dispose to clean up the component list.
   Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      If disposing AndAlso components IsNot Nothing Then
         components.Dispose()
      End If
      MyBase.Dispose(disposing)
   End Sub

   Public WithEvents cmdCancel As System.Windows.Forms.Button
   Public WithEvents cmdOk As System.Windows.Forms.Button
   Public WithEvents cmdNone As System.Windows.Forms.Button
   Public WithEvents cmdPrint As System.Windows.Forms.Button
   'NOTE: The following procedure is required by the Windows Form Designer
   'It can be modified using the Windows Form Designer.  
   'Do not modify it using the code editor.
   <System.Diagnostics.DebuggerStepThrough()> _
   Private Sub InitializeComponent()
      Me.cmdCancel = New System.Windows.Forms.Button
      Me.cmdOk = New System.Windows.Forms.Button
      Me.cmdNone = New System.Windows.Forms.Button
      Me.cmdPrint = New System.Windows.Forms.Button
      Me.lblNgayThang = New System.Windows.Forms.Label
      Me.txtNgayThang = New System.Windows.Forms.TextBox
      Me.lblChuGoi = New System.Windows.Forms.Label
      Me.txtChuGoi = New System.Windows.Forms.TextBox
      Me.lblBiGoi = New System.Windows.Forms.Label
      Me.txtBiGoi = New System.Windows.Forms.TextBox
      Me.lblThoiGianGoi = New System.Windows.Forms.Label
      Me.txtThoiGianGoi = New System.Windows.Forms.TextBox
      Me.lblTrungKe = New System.Windows.Forms.Label
      Me.txtTrungKe = New System.Windows.Forms.TextBox
      Me.lblTien = New System.Windows.Forms.Label
      Me.txtTien = New System.Windows.Forms.TextBox
      Me.lblKieuCuoc = New System.Windows.Forms.Label
      Me.txtKieuCuoc = New System.Windows.Forms.TextBox
      Me.lblBuuCucDen = New System.Windows.Forms.Label
      Me.txtBuuCucDen = New System.Windows.Forms.TextBox
      Me.lblNguoiDung = New System.Windows.Forms.Label
      Me.cboNguoiDung = New System.Windows.Forms.ComboBox
      Me.lblCapDo = New System.Windows.Forms.Label
      Me.txtCapDo = New System.Windows.Forms.TextBox
      Me.lblTGTN = New System.Windows.Forms.Label
      Me.txtTGTN = New System.Windows.Forms.TextBox
      Me.SuspendLayout()
      '
      'cmdCancel
      '
      Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
      Me.cmdCancel.Location = New System.Drawing.Point(369, 350)
      Me.cmdCancel.Name = "cmdCancel"
      Me.cmdCancel.Size = New System.Drawing.Size(80, 25)
      Me.cmdCancel.TabIndex = 5
      Me.cmdCancel.Text = "&Bá qua"
      '
      'cmdOk
      '
      Me.cmdOk.Location = New System.Drawing.Point(281, 350)
      Me.cmdOk.Name = "cmdOk"
      Me.cmdOk.Size = New System.Drawing.Size(80, 25)
      Me.cmdOk.TabIndex = 4
      Me.cmdOk.Text = "&NhËn"
      '
      'cmdNone
      '
      Me.cmdNone.DialogResult = System.Windows.Forms.DialogResult.None
      Me.cmdNone.Location = New System.Drawing.Point(457, 350)
      Me.cmdNone.Name = "cmdNone"
      Me.cmdNone.Size = New System.Drawing.Size(80, 25)
      Me.cmdNone.Text = "&Dõng"
      '
      'cmdPrint
      '
      Me.cmdPrint.DialogResult = System.Windows.Forms.DialogResult.None
      Me.cmdPrint.Location = New System.Drawing.Point(20, 350)
      Me.cmdPrint.Name = "cmdPrint"
      Me.cmdPrint.Size = New System.Drawing.Size(80, 25)
      Me.cmdPrint.Text = "&In"
      '
      'lblNgayThang
      '
      Me.lblNgayThang.AutoSize = True
      Me.lblNgayThang.Location = New System.Drawing.Point(37, 15)
      Me.lblNgayThang.Name = "lblNgayThang"
      Me.lblNgayThang.Size = New System.Drawing.Size(87, 19)
      Me.lblNgayThang.Text = "NgayThang"
      '
      'txtNgayThang
      '
      Me.txtNgayThang.Location = New System.Drawing.Point(147, 12)
      Me.txtNgayThang.MaxLength = 15
      Me.txtNgayThang.Name = "txtNgayThang"
      Me.txtNgayThang.Size = New System.Drawing.Size(116, 23)
      Me.txtNgayThang.TabIndex = 2
      Me.txtNgayThang.Text = "txtNgayThang"
      '
      'lblChuGoi
      '
      Me.lblChuGoi.AutoSize = True
      Me.lblChuGoi.Location = New System.Drawing.Point(37, 45)
      Me.lblChuGoi.Name = "lblChuGoi"
      Me.lblChuGoi.Size = New System.Drawing.Size(87, 19)
      Me.lblChuGoi.Text = "ChuGoi"
      '
      'txtChuGoi
      '
      Me.txtChuGoi.Location = New System.Drawing.Point(147, 42)
      Me.txtChuGoi.MaxLength = 10
      Me.txtChuGoi.Name = "txtChuGoi"
      Me.txtChuGoi.Size = New System.Drawing.Size(116, 23)
      Me.txtChuGoi.TabIndex = 3
      Me.txtChuGoi.Text = "txtChuGoi"
      '
      'lblBiGoi
      '
      Me.lblBiGoi.AutoSize = True
      Me.lblBiGoi.Location = New System.Drawing.Point(37, 75)
      Me.lblBiGoi.Name = "lblBiGoi"
      Me.lblBiGoi.Size = New System.Drawing.Size(87, 19)
      Me.lblBiGoi.Text = "BiGoi"
      '
      'txtBiGoi
      '
      Me.txtBiGoi.Location = New System.Drawing.Point(147, 72)
      Me.txtBiGoi.MaxLength = 20
      Me.txtBiGoi.Name = "txtBiGoi"
      Me.txtBiGoi.Size = New System.Drawing.Size(116, 23)
      Me.txtBiGoi.TabIndex = 4
      Me.txtBiGoi.Text = "txtBiGoi"
      '
      'lblThoiGianGoi
      '
      Me.lblThoiGianGoi.AutoSize = True
      Me.lblThoiGianGoi.Location = New System.Drawing.Point(37, 105)
      Me.lblThoiGianGoi.Name = "lblThoiGianGoi"
      Me.lblThoiGianGoi.Size = New System.Drawing.Size(87, 19)
      Me.lblThoiGianGoi.Text = "ThoiGianGoi"
      '
      'txtThoiGianGoi
      '
      Me.txtThoiGianGoi.Location = New System.Drawing.Point(147, 102)
      Me.txtThoiGianGoi.MaxLength = 10
      Me.txtThoiGianGoi.Name = "txtThoiGianGoi"
      Me.txtThoiGianGoi.Size = New System.Drawing.Size(116, 23)
      Me.txtThoiGianGoi.TabIndex = 5
      Me.txtThoiGianGoi.Text = "txtThoiGianGoi"
      '
      'lblTrungKe
      '
      Me.lblTrungKe.AutoSize = True
      Me.lblTrungKe.Location = New System.Drawing.Point(37, 135)
      Me.lblTrungKe.Name = "lblTrungKe"
      Me.lblTrungKe.Size = New System.Drawing.Size(87, 19)
      Me.lblTrungKe.Text = "TrungKe"
      '
      'txtTrungKe
      '
      Me.txtTrungKe.Location = New System.Drawing.Point(147, 132)
      Me.txtTrungKe.MaxLength = 10
      Me.txtTrungKe.Name = "txtTrungKe"
      Me.txtTrungKe.Size = New System.Drawing.Size(116, 23)
      Me.txtTrungKe.TabIndex = 6
      Me.txtTrungKe.Text = "txtTrungKe"
      '
      'lblTien
      '
      Me.lblTien.AutoSize = True
      Me.lblTien.Location = New System.Drawing.Point(37, 165)
      Me.lblTien.Name = "lblTien"
      Me.lblTien.Size = New System.Drawing.Size(87, 19)
      Me.lblTien.Text = "Tien"
      '
      'txtTien
      '
      Me.txtTien.Location = New System.Drawing.Point(147, 162)
      Me.txtTien.MaxLength = 30
      Me.txtTien.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      Me.txtTien.Name = "txtTien"
      Me.txtTien.Size = New System.Drawing.Size(116, 23)
      Me.txtTien.TabIndex = 7
      Me.txtTien.Text = "txtTien"
      '
      'lblKieuCuoc
      '
      Me.lblKieuCuoc.AutoSize = True
      Me.lblKieuCuoc.Location = New System.Drawing.Point(37, 195)
      Me.lblKieuCuoc.Name = "lblKieuCuoc"
      Me.lblKieuCuoc.Size = New System.Drawing.Size(87, 19)
      Me.lblKieuCuoc.Text = "KieuCuoc"
      '
      'txtKieuCuoc
      '
      Me.txtKieuCuoc.Location = New System.Drawing.Point(147, 192)
      Me.txtKieuCuoc.MaxLength = 30
      Me.txtKieuCuoc.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      Me.txtKieuCuoc.Name = "txtKieuCuoc"
      Me.txtKieuCuoc.Size = New System.Drawing.Size(116, 23)
      Me.txtKieuCuoc.TabIndex = 8
      Me.txtKieuCuoc.Text = "txtKieuCuoc"
      '
      'lblBuuCucDen
      '
      Me.lblBuuCucDen.AutoSize = True
      Me.lblBuuCucDen.Location = New System.Drawing.Point(37, 225)
      Me.lblBuuCucDen.Name = "lblBuuCucDen"
      Me.lblBuuCucDen.Size = New System.Drawing.Size(87, 19)
      Me.lblBuuCucDen.Text = "BuuCucDen"
      '
      'txtBuuCucDen
      '
      Me.txtBuuCucDen.Location = New System.Drawing.Point(147, 222)
      Me.txtBuuCucDen.MaxLength = 30
      Me.txtBuuCucDen.Name = "txtBuuCucDen"
      Me.txtBuuCucDen.Size = New System.Drawing.Size(116, 23)
      Me.txtBuuCucDen.TabIndex = 9
      Me.txtBuuCucDen.Text = "txtBuuCucDen"
      '
      'lblNguoiDung
      '
      Me.lblNguoiDung.AutoSize = True
      Me.lblNguoiDung.Location = New System.Drawing.Point(37, 255)
      Me.lblNguoiDung.Name = "lblNguoiDung"
      Me.lblNguoiDung.Size = New System.Drawing.Size(87, 19)
      Me.lblNguoiDung.Text = "NguoiDung"
      '
      'cboNguoiDung
      '
      Me.cboNguoiDung.Location = New System.Drawing.Point(147, 252)
      Me.cboNguoiDung.Name = "cboNguoiDung"
      Me.cboNguoiDung.Size = New System.Drawing.Size(116, 23)
      Me.cboNguoiDung.TabIndex = 10
      Me.cboNguoiDung.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
      Me.cboNguoiDung.Text = "cboNguoiDung"
      '
      'lblCapDo
      '
      Me.lblCapDo.AutoSize = True
      Me.lblCapDo.Location = New System.Drawing.Point(37, 285)
      Me.lblCapDo.Name = "lblCapDo"
      Me.lblCapDo.Size = New System.Drawing.Size(87, 19)
      Me.lblCapDo.Text = "CapDo"
      '
      'txtCapDo
      '
      Me.txtCapDo.Location = New System.Drawing.Point(147, 282)
      Me.txtCapDo.MaxLength = 30
      Me.txtCapDo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
      Me.txtCapDo.Name = "txtCapDo"
      Me.txtCapDo.Size = New System.Drawing.Size(116, 23)
      Me.txtCapDo.TabIndex = 11
      Me.txtCapDo.Text = "txtCapDo"
      '
      'lblTGTN
      '
      Me.lblTGTN.AutoSize = True
      Me.lblTGTN.Location = New System.Drawing.Point(37, 315)
      Me.lblTGTN.Name = "lblTGTN"
      Me.lblTGTN.Size = New System.Drawing.Size(87, 19)
      Me.lblTGTN.Text = "TGTN"
      '
      'txtTGTN
      '
      Me.txtTGTN.Location = New System.Drawing.Point(147, 312)
      Me.txtTGTN.MaxLength = 15
      Me.txtTGTN.Name = "txtTGTN"
      Me.txtTGTN.Size = New System.Drawing.Size(116, 23)
      Me.txtTGTN.TabIndex = 12
      Me.txtTGTN.Text = "txtTGTN"
      '
      'frmGiaoDichDienThoai
      '
      Me.AutoScaleBaseSize = New System.Drawing.Size(6, 16)
      Me.CancelButton = Me.cmdCancel
      Me.AcceptButton = Me.cmdOk
      Me.ClientSize = New System.Drawing.Size(557, 390)
      Me.Controls.Add(Me.txtNgayThang)
      Me.Controls.Add(Me.lblNgayThang)
      Me.Controls.Add(Me.txtChuGoi)
      Me.Controls.Add(Me.lblChuGoi)
      Me.Controls.Add(Me.txtBiGoi)
      Me.Controls.Add(Me.lblBiGoi)
      Me.Controls.Add(Me.txtThoiGianGoi)
      Me.Controls.Add(Me.lblThoiGianGoi)
      Me.Controls.Add(Me.txtTrungKe)
      Me.Controls.Add(Me.lblTrungKe)
      Me.Controls.Add(Me.txtTien)
      Me.Controls.Add(Me.lblTien)
      Me.Controls.Add(Me.txtKieuCuoc)
      Me.Controls.Add(Me.lblKieuCuoc)
      Me.Controls.Add(Me.txtBuuCucDen)
      Me.Controls.Add(Me.lblBuuCucDen)
      Me.Controls.Add(Me.cboNguoiDung)
      Me.Controls.Add(Me.lblNguoiDung)
      Me.Controls.Add(Me.txtCapDo)
      Me.Controls.Add(Me.lblCapDo)
      Me.Controls.Add(Me.txtTGTN)
      Me.Controls.Add(Me.lblTGTN)
      Me.Controls.Add(Me.cmdCancel)
      Me.Controls.Add(Me.cmdOk)
      Me.Controls.Add(Me.cmdNone)
      Me.Controls.Add(Me.cmdPrint)
      Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
      Me.MaximizeBox = False
      Me.MinimizeBox = False
      Me.Name = "frmGiaoDichDienThoai"
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
      Me.Text = "frmGiaoDichDienThoai"
      Me.ResumeLayout(False)

   End Sub
   Friend WithEvents lblNgayThang As System.Windows.Forms.Label
   Public WithEvents txtNgayThang As System.Windows.Forms.TextBox
   Friend WithEvents lblChuGoi As System.Windows.Forms.Label
   Public WithEvents txtChuGoi As System.Windows.Forms.TextBox
   Friend WithEvents lblBiGoi As System.Windows.Forms.Label
   Public WithEvents txtBiGoi As System.Windows.Forms.TextBox
   Friend WithEvents lblThoiGianGoi As System.Windows.Forms.Label
   Public WithEvents txtThoiGianGoi As System.Windows.Forms.TextBox
   Friend WithEvents lblTrungKe As System.Windows.Forms.Label
   Public WithEvents txtTrungKe As System.Windows.Forms.TextBox
   Friend WithEvents lblTien As System.Windows.Forms.Label
   Public WithEvents txtTien As System.Windows.Forms.TextBox
   Friend WithEvents lblKieuCuoc As System.Windows.Forms.Label
   Public WithEvents txtKieuCuoc As System.Windows.Forms.TextBox
   Friend WithEvents lblBuuCucDen As System.Windows.Forms.Label
   Public WithEvents txtBuuCucDen As System.Windows.Forms.TextBox
   Friend WithEvents lblNguoiDung As System.Windows.Forms.Label
   Public WithEvents cboNguoiDung As System.Windows.Forms.ComboBox
   Friend WithEvents lblCapDo As System.Windows.Forms.Label
   Public WithEvents txtCapDo As System.Windows.Forms.TextBox
   Friend WithEvents lblTGTN As System.Windows.Forms.Label
   Public WithEvents txtTGTN As System.Windows.Forms.TextBox
End Class
