' Registers three modal AutoCAD commands, each opening one dialog: AeccStagedStorage,
' AlignToHECRAS or AeccHECRASImport. Every command runs the same sequence: it disables floating
' windows and shows the dialog modally. A Finally block then re-enables floating windows and
' disposes the dialog, so both happen even if the dialog throws.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Public Class AeccCmdHydroFeatures

#Region "Stage Storage Command"

    ''' <summary>
    ''' The first argument is the command group and the second is the name typed at the prompt. The
    ''' third is the localized name identifier, and Modal keeps the command from running while
    ''' another command is active.
    ''' </summary>
    <CommandMethod("AeccHydroFeatures", "AeccStageStorage", "AeccHF_Cmd_StageStorage", CommandFlags.Modal)>
    Public Shared Sub CommandStageStorage()
        Dim Dialog As New AeccHydroFeatures.AeccStagedStorage
        If (Not Dialog Is Nothing) Then
            AeccShowCommonDialogs.EnableFloatingWindow(False)
            Try
                Dialog.ShowDialog()
            Finally
                AeccShowCommonDialogs.EnableFloatingWindow(True)
                Dialog.Dispose()
            End Try
        End If
    End Sub

#End Region

#Region "HECRAS Commands"

    <CommandMethod("AeccHydroFeatures", "AeccExportHECRAS", "AeccHF_Cmd_ExportHECRAS", CommandFlags.Modal)>
    Public Shared Sub CommandExportHECRAS()
        Dim Dialog As New AeccHydroFeatures.AlignToHECRAS
        If (Not Dialog Is Nothing) Then
            AeccShowCommonDialogs.EnableFloatingWindow(False)
            Try
                Dialog.ShowDialog()
            Finally
                AeccShowCommonDialogs.EnableFloatingWindow(True)
                Dialog.Dispose()
            End Try
        End If
    End Sub

    <CommandMethod("AeccHydroFeatures", "AeccImportHECRAS", "AeccHF_Cmd_ImportHECRAS", CommandFlags.Modal)>
    Public Shared Sub CommandImportHECRAS()
        Dim Dialog As New AeccHydroFeatures.AeccHECRASImport
        If (Not Dialog Is Nothing) Then
            AeccShowCommonDialogs.EnableFloatingWindow(False)
            Try
                Dialog.ShowDialog()
            Finally
                AeccShowCommonDialogs.EnableFloatingWindow(True)
                Dialog.Dispose()
            End Try
        End If
    End Sub

#End Region

End Class
