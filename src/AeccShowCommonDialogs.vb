' Shows Windows Forms common dialogs, modal to a given owner form, for choosing a file to open or
' save or a folder, and returns the chosen path or an empty string. It also exposes a native
' accore.dll entry point that switches floating windows on or off.
Imports System
Imports System.Windows.Forms
Imports System.Runtime.InteropServices    ''for DllImport namespace


Public Module AeccShowCommonDialogs
    ''' <summary>
    ''' The empty body is never run; calls go to the native export named by EntryPoint.
    ''' </summary>
    <DllImport("accore.dll", EntryPoint:="EnableFloatingWindowsHook", SetLastError:=False)> _
    Public Sub EnableFloatingWindow(ByVal enabled As Boolean)

    End Sub


    Public Function ShowFileDlg(ByVal Owner As Form, ByVal bOpen As Boolean, ByVal Filter As String, _
                            ByVal InitialDir As String, ByVal DialogTitle As String) As String

        ' Set before the Try, so a cancelled dialog or any exception yields an empty string.
        ShowFileDlg = ""

        Try
            Dim objFileDlg As FileDialog
            objFileDlg = Nothing

            If bOpen Then
                objFileDlg = New OpenFileDialog
            Else
                objFileDlg = New SaveFileDialog
            End If

            If Not objFileDlg Is Nothing Then
                objFileDlg.Title = DialogTitle
                objFileDlg.Filter = Filter

                objFileDlg.InitialDirectory = InitialDir

                Dim result As DialogResult = objFileDlg.ShowDialog(Owner)

                If result = Windows.Forms.DialogResult.OK Then
                    ShowFileDlg = objFileDlg.FileName
                End If

            End If

        Catch ex As Exception
            ' The error is shown to the user instead of rethrown, so callers see only the empty
            ' result.
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, _
                    AeccHydroFeaturesLib.C3DFuncs.GetCivilAppName())
        End Try

    End Function

    Public Function GetFolder(ByVal Owner As Form, ByVal title As String, ByVal start As String) As String

        GetFolder = ""

        ' There is no exception handler here, so dialog errors reach the caller.
        Dim FolderDialog As New FolderBrowserDialog

        If Not FolderDialog Is Nothing Then
            FolderDialog.SelectedPath = start

            Dim result As DialogResult = FolderDialog.ShowDialog(Owner)

            ' Any result other than OK, such as Cancel, leaves the empty string.
            If result = DialogResult.OK Then
                GetFolder = FolderDialog.SelectedPath
            End If

        End If

    End Function

End Module
