' Forms and the programs' shared state are used from one thread at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class UpdaterTests

    <Fact>
    Public Sub StartedWithoutItsThreeArgumentsShowsTheUsage()
        Dim form As New Updater.UpdaterForm()
        Dim status As Control = form.Controls(0)
        form.OnFormShown(form, EventArgs.Empty)
        Assert.Equal(StringTable.A(-1771466716), status.Text)
    End Sub

End Class
