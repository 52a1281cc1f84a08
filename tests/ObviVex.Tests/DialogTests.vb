Imports System.Reflection
Imports BLData60
Imports BNH_SECURYTY05
Imports ObviVex

' The call dialog under a display, opened as a host opens it, with its users on the stand-in.
Public Class DialogTests

    ''' <summary>
    ''' xUnit builds a new DialogTests for each test, so each test opens its own connection, and the
    ''' dialogs read and write through it as DBWork.
    ''' </summary>
    Private ReadOnly mDb As SqlConnection = Db.Open()

    ''' <summary>
    ''' Title "Calls" becomes the caption that later tests read back from message boxes. Tien 50 is
    ''' replaced when Enter types 2500. BuuCucDen, KieuCuoc and CapDo are never typed, so the tests
    ''' can check that they pass through the dialog unchanged.
    ''' </summary>
    Private Function NewCall() As BOMGiaoDichDienThoai
        Return New BOMGiaoDichDienThoai With {.DBWork = mDb, .Title = "Calls", .Tien = 50, .BuuCucDen = "HN", .KieuCuoc = 3, .CapDo = 2}
    End Function

    ''' <summary>
    ''' Calls the protected OnKeyPress through reflection, so the box's KeyPress handlers run
    ''' without a real keyboard. It returns True when no handler set Handled, meaning the key would
    ''' reach the text. For example, "x" is handled and gives False.
    ''' </summary>
    Private Shared Function KeyTaken(ByVal box As Control, ByVal key As Char) As Boolean
        Dim e As New KeyPressEventArgs(key)
        GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {e})
        Return Not e.Handled
    End Function

    ' Types a call into the dialog, picks the user "admin" when asked, and clicks OK.
    Private Shared Sub Enter(ByVal f As Form, ByVal ChuGoi As String, ByVal PickUser As Boolean)
        ' BiGoi is built from ChuGoi, so each entered call gets its own called number, for example
        ' "501" gives "0912501".
        Dialogs.Field(f, "txtChuGoi").Text = ChuGoi
        Dialogs.Field(f, "txtBiGoi").Text = "0912" & ChuGoi
        Dialogs.Field(f, "txtTien").Text = "2500"
        If PickUser Then
            Dim cbo = CType(Dialogs.Field(f, "cboNguoiDung"), ComboBox)
            ' FindStringExact gives -1 when "admin" is not listed, and setting -1 clears the
            ' selection rather than failing.
            cbo.SelectedIndex = cbo.FindStringExact("admin")
        End If
        Dialogs.Click(f, "cmdOk")
    End Sub

    <Fact>
    Public Sub CancelTakesNothingAndNumberBoxesTakeOnlyNumberKeys()
        ' The step runs inside the modal loop on a timer tick, so results are gathered here and
        ' asserted only after Show has returned.
        Dim taken As New List(Of Boolean)
        ' The decimal separator is taken from the current culture, so the expected pattern holds
        ' under any regional setting.
        Dim sep As Char = Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator(0)
        Dim o = NewCall()
        Using New Dialogs(Sub(f)
                              Dim box = Dialogs.Field(f, "txtTien")
                              For Each key As Char In {"7"c, sep, ChrW(Keys.Back), "x"c}
                                  taken.Add(KeyTaken(box, key))
                              Next
                              Dialogs.Field(f, "txtChuGoi").Text = "999"
                              Dialogs.Click(f, "cmdCancel")
                          End Sub)
            Assert.False(o.Show())
        End Using
        Assert.Equal({True, True, True, False}, taken)
        Assert.Equal("", o.ChuGoi)
    End Sub

    <Fact>
    Public Sub OkTakesTheTypedValuesAndThePickedUser()
        Dim o = NewCall()
        ' An empty Leftovers means no extra form, such as a message box, was still open after the
        ' steps ran out.
        Using d As New Dialogs(Sub(f) Enter(f, "501", True))
            Assert.True(o.Show())
            Assert.Empty(d.Leftovers)
        End Using
        ' BuuCucDen was never typed, so "HN" shows that the dialog loaded the preset value into
        ' its box and read it back on OK.
        Assert.Equal({"501", "0912501", "HN"}, {o.ChuGoi, o.BiGoi, o.BuuCucDen})
        Assert.Equal(2500.0, o.Tien)
        ' CObj makes an Object array, so the integer ID and the string name can be compared
        ' together.
        Assert.Equal({1, "admin"}, {CObj(o.NguoiDung.ID), o.NguoiDung.UserName})
    End Sub

    <Fact>
    Public Sub EmptiedAmountBoxReadsAsZero()
        Dim o = NewCall()
        Using d As New Dialogs(Sub(f)
                                   ' Clearing the amount must give 0 on OK instead of a validation
                                   ' message; an empty Leftovers confirms that no box appeared.
                                   Dialogs.Field(f, "txtTien").Text = ""
                                   Dialogs.Field(f, "txtBuuCucDen").Text = "DN"
                                   Dialogs.Click(f, "cmdOk")
                               End Sub)
            Assert.True(o.Show())
            Assert.Empty(d.Leftovers)
        End Using
        Assert.Equal(0.0, o.Tien)
        ' CStr turns the two numbers into strings so that all three values fit in one String
        ' array.
        Assert.Equal({"DN", "3", "2"}, {o.BuuCucDen, CStr(o.KieuCuoc), CStr(o.CapDo)})
    End Sub

    <Fact>
    Public Sub FocusedBoxIsHighlighted()
        Dim seen As New List(Of String)
        ' Each step runs on its own tick, so the focus change from the previous step has been
        ' processed before the colour is read.
        Using New Dialogs(Sub(f) Dialogs.Field(f, "txtChuGoi").Focus(),
                          Sub(f)
                              seen.Add(Dialogs.Field(f, "txtChuGoi").BackColor.Name)
                              Dialogs.Field(f, "txtBiGoi").Focus()
                          End Sub,
                          Sub(f)
                              seen.Add(Dialogs.Field(f, "txtChuGoi").BackColor.Name)
                              Dialogs.Click(f, "cmdCancel")
                          End Sub)
            NewCall().Show()
        End Using
        ' The box is "Yellow" while it holds focus and "White" once focus has moved to txtBiGoi.
        Assert.Equal({"Yellow", "White"}, seen)
    End Sub

    <Fact>
    Public Sub BadDateShowsTheMessageAndKeepsTheDialogOpen()
        Dim o = NewCall()
        Dim title As String = Nothing, stillOpen As Boolean
        ' Step one enters a bad date and presses OK. Step two then runs on the message box, now
        ' the topmost form, records its caption and closes it. Step three runs on the dialog
        ' again, which is still open.
        Using d As New Dialogs(Sub(f)
                                   Dialogs.Field(f, "txtNgayThang").Text = "not a date"
                                   Dialogs.Click(f, "cmdOk")
                               End Sub,
                               Sub(f)
                                   title = f.Text
                                   f.Close()
                               End Sub,
                               Sub(f)
                                   stillOpen = Dialogs.Field(f, "txtNgayThang").Text = "not a date"
                                   Dialogs.Click(f, "cmdCancel")
                               End Sub)
            Assert.False(o.Show())
            Assert.Empty(d.Leftovers)
        End Using
        ' The message box caption is the call's Title.
        Assert.Equal("Calls", title)
        ' The dialog kept the bad text instead of closing or resetting it.
        Assert.True(stillOpen)
    End Sub

    <Fact>
    Public Sub InputDataSavesEachCallEntered()
        Dim col As New BOMColGiaoDichDienThoai With {.DBWork = mDb, .Title = "Calls", .NguoiDung = New BSNguoiDung With {.ID = 2},
                                                     .DataIOMethod = BNHEnumData.BNHDatabeseIOMethod.Mixed}
        ' InputData opens one dialog per call. The first call picks "admin" and the second picks
        ' no user. The third dialog is ended with cmdNone, which stops the input loop.
        Using d As New Dialogs(Sub(f) Enter(f, "601", True), Sub(f) Enter(f, "602", False), Sub(f) Dialogs.Click(f, "cmdNone"))
            Assert.True(col.InputData(bIsSaveInput:=True))
            Assert.Empty(d.Leftovers)
        End Using
        Dim calls = col.Cast(Of BOMGiaoDichDienThoai)().ToArray()
        Assert.Equal({"601", "602"}, calls.Select(Function(o) o.ChuGoi))
        ' The user picked in the box is kept; with none picked, the list's user is taken.
        Dim users = {1, 2}
        For i As Integer = 0 To 1
            ' A fresh object loaded by ID reads the stored row, so these checks test the database
            ' and not the objects held in memory.
            Dim back As New BOMGiaoDichDienThoai With {.ID = calls(i).ID, .DBWork = mDb}
            back.Load()
            Assert.Equal({calls(i).ID, users(i)}, {back.ID, back.NguoiDung.ID})
            Assert.Equal(calls(i).ChuGoi, back.ChuGoi)
        Next
    End Sub

    <Fact>
    Public Sub DatabaseErrorsShowTheirMessageAndFail()
        Dim titles As New List(Of String)
        ' Records each message box caption and closes the box. It is used twice, once for each
        ' failing load, in the order the loads run.
        Dim close As Action(Of Form) = Sub(f)
                                           titles.Add(f.Text)
                                           f.Close()
                                       End Sub
        Using d As New Dialogs(close, close)
            ' Built with "NO_TABLE", the call and the list each return False from their load and
            ' show one message box captioned with their own Title.
            Assert.False(New BOMGiaoDichDienThoai("NO_TABLE") With {.DBWork = mDb, .Title = "Calls"}.Load())
            Assert.False(New BOMColGiaoDichDienThoai("NO_TABLE") With {.DBWork = mDb, .Title = "List"}.LoadAll())
            Assert.Empty(d.Leftovers)
        End Using
        Assert.Equal({"Calls", "List"}, titles)
    End Sub

    <Fact>
    Public Sub UnreadableRowFailsItsLoadAndFreesTheConnection()
        ' A stored call with no date cannot be read into a call.
        Db.Scalar(mDb, "INSERT INTO DATA_BOMGiaoDichDienThoai (Parent, ChuGoi) VALUES (81, '219')")
        ' MAX(ID) right after the insert picks out the row just added.
        Dim ID = CInt(Db.Scalar(mDb, "SELECT MAX(ID) FROM DATA_BOMGiaoDichDienThoai"))
        Dim titles As New List(Of String)
        Dim close As Action(Of Form) = Sub(f)
                                           titles.Add(f.Text)
                                           f.Close()
                                       End Sub
        ' The Finally removes the inserted row even when an assert fails, so other tests never
        ' load it.
        Try
            Dim col As New BOMColGiaoDichDienThoai With {.DBWork = mDb, .Title = "List"}
            Using d As New Dialogs(close, close)
                Assert.False(New BOMGiaoDichDienThoai With {.ID = ID, .DBWork = mDb, .Title = "Calls"}.Load())
                ' The failed Load left the row in place, and this query reuses mDb straight after
                ' it, so it also checks that the connection is still usable.
                Assert.Equal(ID, CInt(Db.Scalar(mDb, "SELECT ID FROM DATA_BOMGiaoDichDienThoai WHERE ID = @p0", ID)))
                ' Parent 81 holds the unreadable row, so loading by that parent fails as well.
                Assert.False(col.LoadByParent(81))
                Assert.Empty(d.Leftovers)
            End Using
            ' The failed load leaves no partly read calls in the list.
            Assert.Equal(0, col.Count)
            Assert.Equal({"Calls", "List"}, titles)
        Finally
            Db.Scalar(Db.Open(), "DELETE FROM DATA_BOMGiaoDichDienThoai WHERE ID = @p0", ID)
        End Try
    End Sub

End Class
