' Answers the dialogs that the library opens modally: a timer on the test's thread ticks inside
' their modal loop and runs one step a tick on the topmost open form.
Friend Class Dialogs
    Implements IDisposable

    Private ReadOnly mSteps As Queue(Of Action(Of Form))
    Private ReadOnly mTimer As New Timer With {.Interval = 50}

    Public Sub New(ParamArray steps() As Action(Of Form))
        mSteps = New Queue(Of Action(Of Form))(steps)
        AddHandler mTimer.Tick, AddressOf OnTick
        mTimer.Start()
    End Sub

    Private Sub OnTick(ByVal sender As Object, ByVal e As EventArgs)
        Dim forms = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).ToArray()
        If forms.Length = 0 Then Return
        If mSteps.Count = 0 Then
            mTimer.Stop()
        Else
            mSteps.Dequeue()(forms.Last)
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
