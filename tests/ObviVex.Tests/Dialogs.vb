' Answers the dialogs that the library opens modally: a timer on the test's thread ticks inside
' their modal loop and runs one step a tick on the topmost open form. Once the steps are done, it
' closes any form still open, a message box say, and keeps its text in Leftovers.
Friend Class Dialogs
    Implements IDisposable

    Private ReadOnly mSteps As Queue(Of Action(Of Form))
    Private ReadOnly mTimer As New Timer With {.Interval = 50}
    Public ReadOnly Leftovers As New List(Of String)

    Public Sub New(ParamArray steps() As Action(Of Form))
        mSteps = New Queue(Of Action(Of Form))(steps)
        AddHandler mTimer.Tick, AddressOf OnTick
        mTimer.Start()
    End Sub

    Private Sub OnTick(ByVal sender As Object, ByVal e As EventArgs)
        Dim forms = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).ToArray()
        If forms.Length = 0 Then Return
        Dim top = forms.Last
        If mSteps.Count = 0 Then
            Leftovers.Add(String.Join(" ", top.Controls.Cast(Of Control)().Select(Function(c) c.Text)))
            top.Close()
        Else
            ' Posted, so that a message box that the step opens gets the next ticks.
            Dim st = mSteps.Dequeue()
            top.BeginInvoke(New Action(Sub() st(top)))
        End If
    End Sub

    Public Shared Function Field(ByVal f As Form, ByVal name As String) As Control
        Return f.Controls.Find(name, True)(0)
    End Function

    Public Shared Sub Click(ByVal f As Form, ByVal name As String)
        CType(Field(f, name), Button).PerformClick()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mTimer.Dispose()
    End Sub

End Class

' A test class whose tests fail when they leave a message box open; the box is closed.
Public MustInherit Class NoMessageBoxes
    Implements IDisposable

    Private ReadOnly mGuard As New Dialogs()

    Public Sub Dispose() Implements IDisposable.Dispose
        mGuard.Dispose()
        Assert.Empty(mGuard.Leftovers)
    End Sub

End Class
