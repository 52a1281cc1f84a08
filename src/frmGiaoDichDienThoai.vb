' A dialog that edits one BOMGiaoDichDienThoai record held in mObject, with a combo box for
' choosing its user. The caller sets mObject and the other properties, calls PrepareControls to
' fill the combo box, then shows the form. On OK, the date fields are checked and TakeObject is
' run. In single-edit mode the dialog then closes with OK. In input mode the record gets Col's
' settings, is optionally saved, and is added to Col, and a fresh record is bound to the same
' controls for the next entry.
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports BNH_SECURYTY05   'for-BSUserSecurity
Imports BSHotelSercurity   'for-BSFeatureSecurity

Friend Class frmGiaoDichDienThoai
   Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

   Public Sub New()
      MyBase.New()

      'This call is required by the Windows Form Designer.
      InitializeComponent()

      'Add any initialization after the InitializeComponent() call

   End Sub

   'Required by the Windows Form Designer
   Private components As System.ComponentModel.IContainer

#End Region

   '-------------------------------------------------------------------------
   '-------------------------------------------------------------------------
   '-------------------------------------------------------------------------
   '-------------------------------------------------------------------------
   Private mvarColNguoiDung As BSColNguoiDung
   ''' <summary>
   ''' Users listed in the combo box; if left Nothing, PrepareControls loads them from mObject's
   ''' database.
   ''' </summary>
   Public Property ColNguoiDung() As BSColNguoiDung
      Get
         ColNguoiDung = mvarColNguoiDung
      End Get
      Set(ByVal Value As BSColNguoiDung)
         mvarColNguoiDung = Value
      End Set
   End Property
   '-------------------------------------------------------------------------
   Private mvarIsSaveInput As Boolean
   ''' <summary>
   ''' Used only in input mode: when True, each accepted record is saved before being added to Col.
   ''' </summary>
   Public Property IsSaveInput() As Boolean
      Get
         IsSaveInput = mvarIsSaveInput
      End Get
      Set(ByVal Value As Boolean)
         mvarIsSaveInput = Value
      End Set
   End Property
   '-------------------------------------------------------------------------
   Private mvarUserLogin As BSNguoiDung
   ''' <summary>
   ''' Fallback user in input mode when nothing is picked in the combo box; when this is Nothing,
   ''' Col.NguoiDung is used instead.
   ''' </summary>
   Public Property UserLogin() As BSNguoiDung
      Get
         UserLogin = mvarUserLogin
      End Get
      Set(ByVal Value As BSNguoiDung)
         mvarUserLogin = Value
      End Set
   End Property
   '-------------------------------------------------------------------------
   Private mvarObjCurrent As BOMGiaoDichDienThoai
   ''' <summary>
   ''' Must be set before PrepareControls and before any error message, because its DBWork,
   ''' DataIOMethod and Title are read there; in input mode it is replaced after each OK.
   ''' </summary>
   Public Property mObject() As BOMGiaoDichDienThoai
      Get
         mObject = mvarObjCurrent
      End Get
      Set(ByVal Value As BOMGiaoDichDienThoai)
         mvarObjCurrent = Value
      End Set
   End Property
   '-------------------------------------------------------------------------
   Private Function CheckValid() As Boolean
      Dim sMsg As String
      Try
         If txtNgayThang.Text.Trim <> "" Then
            ' The value is discarded; only whether the culture-dependent string-to-Date conversion
            ' throws matters.
            Dim d As Date = txtNgayThang.Text.Trim
         End If
      Catch ex As Exception
         sMsg = "NgayThang sai"
         GoTo NhacNho
      End Try
      Try
         If txtTGTN.Text.Trim <> "" Then
            Dim d As Date = txtTGTN.Text.Trim
         End If
      Catch ex As Exception
         sMsg = "TGTN sai"
         GoTo NhacNho
      End Try

      ' Reached only when both checks pass, skipping the message below.
      Return True

NhacNho:
      MessageBox.Show(sMsg, Me.mObject.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
      Return False
   End Function
   '-------------------------------------------------------------------------
   '-------------------------------------------------------------------------
   '-------------------------------------------------------------------------
   '-------------------------------------------------------------------------
   Private mvarCol As BOMColGiaoDichDienThoai
   ''' <summary>
   ''' Target collection in input mode; its database, table, title, user and report settings are
   ''' copied into every record added.
   ''' </summary>
   Public Property Col() As BOMColGiaoDichDienThoai
      Get
         Col = mvarCol
      End Get
      Set(ByVal Value As BOMColGiaoDichDienThoai)
         mvarCol = Value
      End Set
   End Property
   '------------------------------------------------------
   Private mvarInputData As Boolean
   ''' <summary>
   ''' True selects repeated entry into Col with the form staying open; False makes OK simply close
   ''' the dialog.
   ''' </summary>
   Public Property InputData() As Boolean
      Get
         InputData = mvarInputData
      End Get
      Set(ByVal Value As Boolean)
         mvarInputData = Value
      End Set
   End Property
   '------------------------------------------------------
   Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click
      ' Invalid input keeps the dialog open with the record unchanged.
      If Not CheckValid() Then
         Exit Sub
      End If
      ' The assignments from Col below run after TakeObject, so Col's values are the ones kept.
      mvarObjCurrent.TakeObject()
      If mvarInputData Then
         mvarObjCurrent.DBWork = mvarCol.DBWork
         mvarObjCurrent.DataIOMethod = mvarCol.DataIOMethod
         mvarObjCurrent.TableName = mvarCol.TableName
         mvarObjCurrent.Title = mvarCol.Title
         ' The user picked in the combo box is kept. With none picked, a logged-in user, when set,
         ' takes precedence over the collection's user.
         If cboNguoiDung.SelectedIndex < 0 Then
            If mvarUserLogin Is Nothing Then
               mvarObjCurrent.NguoiDung = mvarCol.NguoiDung
            Else
               mvarObjCurrent.NguoiDung = mvarUserLogin
            End If
         End If
         mvarObjCurrent.ReportFileName = mvarCol.ReportFileName
         ' Without IsSaveInput the record is added to Col unsaved.
         If mvarIsSaveInput Then
            mvarObjCurrent.Save()
         End If
         mvarCol.Add(mvarObjCurrent)

         ' The added record is left as it is, and a new record with Col's settings takes over the
         ' form's controls, so ShowObject resets the fields.
         mvarObjCurrent = New BOMGiaoDichDienThoai(mvarCol.TableName)
         mvarObjCurrent.DBWork = mvarCol.DBWork
         mvarObjCurrent.ACCWork = mvarCol.ACCWork
         mvarObjCurrent.DataIOMethod = mvarCol.DataIOMethod
         mvarObjCurrent.Title = mvarCol.Title
         mvarObjCurrent.TableName = mvarCol.TableName
         mvarObjCurrent.SetControlToObject(Me)
         mvarObjCurrent.ShowObject()
         ' OK comes back only when a user is picked again; nothing here re-enables Cancel, so the
         ' visible None button is the way out, returning OK.
         cmdOk.Enabled = False
         cmdCancel.Enabled = False
      Else
         Me.DialogResult = DialogResult.OK
      End If
   End Sub
   '------------------------------------------------------
   Private Sub cmdNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNone.Click
      ' Closes with OK without validating or taking the current input.
      Me.DialogResult = DialogResult.OK
   End Sub

   Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
      Me.DialogResult = DialogResult.Cancel
   End Sub

   Private Sub frmGiaoDichDienThoai_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      Me.cmdOk.NotifyDefault(True)
      ' OK stays disabled until the combo box selection changes.
      cmdOk.Enabled = False

      If mvarInputData Then
         cmdNone.Enabled = True
         cmdNone.Visible = True
      Else
         cmdNone.Enabled = False
         cmdNone.Visible = False
         ' With None hidden, OK moves to Cancel's place and Cancel to None's, closing the gap.
         cmdOk.Location = cmdCancel.Location
         cmdCancel.Location = cmdNone.Location
      End If
   End Sub
   '------------------------------------------------------
   Friend Function SetStatusControls() As Boolean
      Try
         Return True
      Catch ex As Exception
         MessageBox.Show(ex.Message.ToString(), Me.mObject.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try
   End Function
   '------------------------------------------------------
   Public Function PrepareControls() As Boolean
      Try
         ' Without a list of users set by the caller, the users are loaded from mObject's database.
         If mvarColNguoiDung Is Nothing Then
            mvarColNguoiDung = New BSColNguoiDung
            mvarColNguoiDung.DBWork = Me.mObject.DBWork
            mvarColNguoiDung.DataIOMethod = Me.mObject.DataIOMethod
            mvarColNguoiDung.LoadAll()
         End If
         mvarColNguoiDung.ShowToComboBox(cboNguoiDung)
         Return True
      Catch ex As Exception
         MessageBox.Show(ex.Message.ToString(), Me.mObject.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try
   End Function
   '------------------------------------------------------
   Public Sub Combo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboNguoiDung.SelectedIndexChanged
      Try
         If sender Is Me.cboNguoiDung Then
            ' SelectedItem is Nothing when the index is -1, which clears the record's user.
            Me.mvarObjCurrent.NguoiDung = Me.cboNguoiDung.SelectedItem
         End If
         cmdOk.Enabled = True
      Catch ex As Exception
         MessageBox.Show(ex.Message.ToString(), Me.mObject.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
      End Try
   End Sub

End Class
