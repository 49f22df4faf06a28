Imports System.Globalization
Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AutoCAD.Interop.Common

''' <summary>Draws the water levels of a HEC-RAS GIS results file as polylines.</summary>
Public Class AeccHECRASImport
    Inherits Form

    Private txtFile As New TextBox With {.Bounds = New Rectangle(90, 12, 250, 20)}
    ''' <summary>
    ''' The layer box starts filled in, so OK works without typing a layer name, while
    ''' ImportWaterLevels refuses an empty one.
    ''' </summary>
    Private txtLayer As New TextBox With {.Bounds = New Rectangle(90, 42, 250, 20), .Text = "WATER"}
    Private WithEvents btnBrowse As New Button With {.Text = "Browse...", .Location = New Point(346, 10)}
    Private WithEvents btnOK As New Button With {.Text = "OK", .Location = New Point(184, 80)}
    Private btnHelp As New Button With {.Text = "Help", .Location = New Point(265, 80)}

    Public Sub New()
        Text = "Import from HEC-RAS"
        ClientSize = New Size(433, 115)
        ' The Cancel button closes the dialog through its DialogResult, with no handler of its
        ' own.
        Controls.AddRange({New Label With {.Text = "File:", .Location = New Point(12, 15), .AutoSize = True}, New Label With {.Text = "Layer:", .Location = New Point(12, 45), .AutoSize = True},
                           txtFile, txtLayer, btnBrowse, btnOK, btnHelp, New Button With {.Text = "Cancel", .Location = New Point(346, 80), .DialogResult = DialogResult.Cancel}})
        AddHandler btnHelp.Click, Sub() AeccC3DCOM.OpenHelp("AeccHF_ImportHECRAS")
    End Sub

    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click
        Dim FileName As String = ShowFileDlg(Me, True, "HEC-RAS GIS files (*.sdf;*.geo)|*.sdf;*.geo", "", "Import from HEC-RAS")
        ' An empty name from the file dialog leaves the box's earlier text in place.
        If (FileName <> "") Then txtFile.Text = FileName
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim ErrMsg As String = ""
        Dim Count As Integer = ImportWaterLevels(txtFile.Text, txtLayer.Text, ErrMsg)
        If (Count > 0) Then
            MsgBox(Count & " water level polylines drawn.", MsgBoxStyle.Information, C3DFuncs.GetCivilAppName())
            ' Setting DialogResult closes the dialog only after at least one polyline was drawn;
            ' on failure the message shows and the form stays open for another try.
            DialogResult = DialogResult.OK
        Else
            MsgBox(ErrMsg, MsgBoxStyle.Exclamation, C3DFuncs.GetCivilAppName())
        End If
    End Sub

    ''' <summary>
    ''' Each WATER ELEVATION of a cross-section gives a polyline along its CUT LINE; returns how
    ''' many. An empty name, an unreadable file or one without water elevations draws none.
    ''' </summary>
    Public Shared Function ImportWaterLevels(FileName As String, LayerName As String, ByRef ErrMsg As String) As Integer
        If (FileName = "" OrElse LayerName = "") Then
            ErrMsg = "Enter the file to read and the layer's name."
            Return 0
        End If

        Dim Levels As New List(Of Tuple(Of Double(), Double))
        Try
            ' Splits on commas and spaces, dropping empty pieces, and parses with the invariant
            ' culture, the same number format ExportAlignment writes; "10, 0, 1" gives {10, 0, 1},
            ' and a piece that is not a number throws, so the Catch below ends the whole import.
            Dim Values As Func(Of String, Double()) = Function(s) Array.ConvertAll(s.Split({","c, " "c}, StringSplitOptions.RemoveEmptyEntries), Function(v) Double.Parse(v, CultureInfo.InvariantCulture))
            Dim Block As String = ""
            Dim CutLine As New List(Of Double)
            Dim Elevations As Double() = {}
            For Each Line As String In IO.File.ReadAllLines(FileName)
                ' A line with a colon starts or labels a block; a line without one is data for the
                ' block named last.
                Dim Colon As Integer = Line.IndexOf(":"c)
                If (Colon < 0) Then
                    ' Only the first two numbers of each cut line row, X and Y, are kept, so "10,
                    ' 0, 1" adds 10 and 0.
                    If (Block = "CUT LINE") Then CutLine.AddRange(Values(Line).Take(2))
                    Continue For
                End If
                Block = Line.Substring(0, Colon).Trim()
                If (Block = "WATER ELEVATION") Then
                    Elevations = Values(Line.Substring(Colon + 1))
                ElseIf (Block = "END") Then
                    ' Select is lazy, but AddRange runs it at once, so every level gets its own
                    ' copy of the cut line before the Clear below; a section without a water
                    ' elevation adds nothing.
                    Levels.AddRange(Elevations.Select(Function(z) Tuple.Create(CutLine.ToArray(), z)))
                    CutLine.Clear()
                    ' Resetting keeps one section's elevations from being drawn along the next
                    ' section's cut line.
                    Elevations = {}
                End If
            Next
        Catch exc As Exception
            ErrMsg = exc.Message
            Return 0
        End Try
        If (Levels.Count = 0) Then
            ErrMsg = "The file holds no water elevation."
            Return 0
        End If

        ' The layer is made only once levels exist, so a file without any adds no layer.
        CoreStuff.EnsureLayer(LayerName)
        For Each Level As Tuple(Of Double(), Double) In Levels
            Dim Pline As AcadLWPolyline = New AeccApplication().ActiveDocument.ModelSpace.AddLightWeightPolyline(Level.Item1)
            Pline.Elevation = Level.Item2
            Pline.Layer = LayerName
        Next
        Return Levels.Count
    End Function

End Class
