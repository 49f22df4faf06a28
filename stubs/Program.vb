' Stand-in for the CAD host program: loads the plug-in into a drawing and runs typed commands.
Imports System.Reflection
Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AutoCAD.Runtime

Module Program

    <STAThread>
    Sub Main(args As String())
        AeccApplication.Drawing = AeccDocument.Open(args(0))
        Dim PlugIn As Assembly = Assembly.LoadFrom(args(1))
        Dim Apps As New List(Of IExtensionApplication)
        Dim Commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        For Each T As Type In PlugIn.GetTypes()
            If GetType(IExtensionApplication).IsAssignableFrom(T) Then Apps.Add(Activator.CreateInstance(T, True))
            For Each M As MethodInfo In T.GetMethods()
                Dim Command As CommandMethodAttribute = M.GetCustomAttribute(Of CommandMethodAttribute)()
                If Command IsNot Nothing Then Commands(Command.GlobalName) = M
            Next
        Next
        Apps.ForEach(Sub(App) App.Initialize())

        Dim Line As String = Console.ReadLine()
        Do Until Line Is Nothing
            If Commands.ContainsKey(Line.Trim()) Then
                ' Invoking with no target works only for Shared command methods; AutoCAD creates
                ' an instance of the command's class for instance methods.
                Commands(Line.Trim()).Invoke(Nothing, Nothing)
            ElseIf Line.Trim() <> "" Then
                Console.WriteLine("Unknown command: " & Line)
            End If
            Line = Console.ReadLine()
        Loop

        Apps.ForEach(Sub(App) App.Terminate())
        AeccApplication.Drawing.Save(args(0))
    End Sub

End Module
