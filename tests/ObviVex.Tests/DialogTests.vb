Imports System.Reflection
Imports ObviVex

' The call dialog under a display, opened as a host opens it.
Public Class DialogTests

    Private Shared Function KeyTaken(ByVal box As Control, ByVal key As Char) As Boolean
        Dim e As New KeyPressEventArgs(key)
        GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {e})
        Return Not e.Handled
    End Function

    <Fact>
    Public Sub NumericBoxesTakeOnlyNumberKeys()
        Dim taken As New List(Of Boolean)
        Dim sep As Char = Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator(0)
        Using New Dialogs(Sub(f)
                              Dim box = Dialogs.Field(f, "txtTien")
                              For Each key As Char In {"7"c, sep, ChrW(Keys.Back), "x"c}
                                  taken.Add(KeyTaken(box, key))
                              Next
                              Dialogs.Click(f, "cmdCancel")
                          End Sub)
            Assert.False(New BOMGiaoDichDienThoai().Show())
        End Using
        Assert.Equal({True, True, True, False}, taken)
    End Sub

    <Fact>
    Public Sub EmptiedAmountBoxReadsAsZero()
        Dim o As New BOMGiaoDichDienThoai With {.Tien = 50, .BuuCucDen = "HN"}
        Using d As New Dialogs(Sub(f)
                                   Dialogs.Field(f, "txtTien").Text = ""
                                   Dialogs.Field(f, "txtBuuCucDen").Text = "DN"
                                   Dialogs.Click(f, "cmdOk")
                               End Sub)
            Assert.True(o.Show())
            Assert.Empty(d.Leftovers)
        End Using
        Assert.Equal(0.0, o.Tien)
        Assert.Equal("DN", o.BuuCucDen)
    End Sub

End Class
