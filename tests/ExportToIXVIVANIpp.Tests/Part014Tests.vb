Imports System.IO
Imports AvalonDock.Presentation.AvalonDock.ViewModel
Imports AvalonDock.Presentation.Interfaces
Imports AvalonDock.Presentation.Messages
Imports CommunityToolkit.Mvvm.Messaging

Public Class Part014Tests

    Private Class Parent
        Implements ILayoutViewModelParent
        Public Property IsBusy As Boolean Implements ILayoutViewModelParent.IsBusy
        Public Property DirAppData As String Implements ILayoutViewModelParent.DirAppData
        Public Property LayoutContextKey As String Implements ILayoutViewModelParent.LayoutContextKey
    End Class

    Private Shared Function NewDir() As String
        ' Each test gets its own folder under the temp path, so the file counts are not disturbed
        ' by other runs.
        Dim dir = Path.Combine(Path.GetTempPath(), "h2-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    <Fact>
    Public Sub SaveLayoutCommandWritesTheFileOfTheCurrentContext()
        Dim parent As New Parent With {.DirAppData = NewDir(), .LayoutContextKey = "Dev"}
        Dim vm As New AvalonDockLayoutViewModel(parent)

        ' With key Dev the layout goes to AvalonDockLayout_Dev.config.
        vm.SaveLayoutCommand.Execute("<LayoutRoot />")
        ' A blank key writes AvalonDockLayout.config, without a suffix.
        parent.LayoutContextKey = " "
        vm.SaveLayoutCommand.Execute("<Default />")
        ' A parameter that is not a string writes nothing, as the count of two files shows.
        vm.SaveLayoutCommand.Execute(42)

        Assert.Equal("<LayoutRoot />", File.ReadAllText(Path.Combine(parent.DirAppData, "AvalonDockLayout_Dev.config")))
        Assert.Equal("<Default />", File.ReadAllText(Path.Combine(parent.DirAppData, "AvalonDockLayout.config")))
        Assert.Equal(2, Directory.GetFiles(parent.DirAppData).Length)
        Directory.Delete(parent.DirAppData, True)
    End Sub

    <Fact>
    Public Sub SwitchLayoutContextSavesTheOldLayoutAndLoadsOnlyAnExistingNewOne()
        Dim parent As New Parent With {.DirAppData = NewDir()}
        Dim vm As New AvalonDockLayoutViewModel(parent)
        Dim view As New Object
        ' This handler answers the layout request in place of the view, with a fixed string that
        ' SwitchLayoutContext saves under the old context.
        WeakReferenceMessenger.Default.Register(Of GetXmlLayoutStringMessage)(view, Sub(r, m) m.LayoutXmlString = "<Layout />")
        Try
            ' Dev's layout is saved, but Prod has no file yet, so nothing is loaded and the result
            ' is False.
            Assert.False(vm.SwitchLayoutContext("Dev", "Prod"))
            Assert.Equal("<Layout />", File.ReadAllText(Path.Combine(parent.DirAppData, "AvalonDockLayout_Dev.config")))
            ' An empty old context saves nothing (the folder still holds one file), and Test has
            ' no file, so the result is False.
            Assert.False(vm.SwitchLayoutContext("", "Test"))
            Assert.Single(Directory.GetFiles(parent.DirAppData))
            ' Dev's file now exists, so switching to it loads it and returns True.
            Assert.True(vm.SwitchLayoutContext("Prod", "Dev"))
        Finally
            ' Unregistering in Finally stops the handler on the shared default messenger from
            ' answering in other tests.
            WeakReferenceMessenger.Default.UnregisterAll(view)
            Directory.Delete(parent.DirAppData, True)
        End Try
    End Sub

End Class
