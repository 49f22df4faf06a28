' Stand-in for the CAD host's managed runtime: only the members the plug-in calls.

Namespace Autodesk.AutoCAD.Runtime

    Public Enum CommandFlags
        Modal = 0
    End Enum

    Public Class CommandMethodAttribute
        Inherits Attribute

        Public ReadOnly GlobalName As String

        ''' <summary>
        ''' Drops the group, localized name and flags, which AutoCAD's attribute keeps.
        ''' </summary>
        Public Sub New(group As String, globalName As String, localizedNameId As String, flags As CommandFlags)
            Me.GlobalName = globalName
        End Sub
    End Class

    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices

    Public NotInheritable Class Application
        Public Shared Sub InvokeHelp(file As String, topic As String)
            Console.WriteLine("Help: " & topic)
        End Sub
    End Class

End Namespace
