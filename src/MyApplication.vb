' Hooks into AutoCAD's extension loading with initialize and terminate handlers that do nothing.
Imports Autodesk.AutoCAD.Runtime

Friend Class MyApplication
    Implements IExtensionApplication

    Public Sub Initialize() Implements IExtensionApplication.Initialize
    End Sub

    Public Sub Terminate() Implements IExtensionApplication.Terminate
    End Sub

End Class
