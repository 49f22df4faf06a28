Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiLand

''' <summary>The stage-storage table of a surface's contours.</summary>
Public Class AeccStagedStorage
    Inherits Form

    Private cboSurface As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(90, 12), .Width = 250}
    Private chkObjectsOnly As New CheckBox With {.Text = "Extract as drawing objects only", .Bounds = New Rectangle(12, 40, 250, 20)}
    Private chkRemain As New CheckBox With {.Text = "Keep the extracted polylines", .Bounds = New Rectangle(12, 64, 250, 20)}
    Private chkLayer As New CheckBox With {.Text = "Move them to layer:", .Bounds = New Rectangle(12, 88, 160, 20)}
    Private txtLayer As New TextBox With {.Bounds = New Rectangle(180, 88, 160, 20)}
    Private lvTable As New ListView With {.View = View.Details, .Bounds = New Rectangle(12, 120, 480, 200)}
    Private WithEvents btnCalculate As New Button With {.Text = "Calculate", .Location = New Point(255, 332)}
    Private btnHelp As New Button With {.Text = "Help", .Location = New Point(336, 332)}

    Public Sub New()
        Text = "Stage Storage"
        ClientSize = New Size(504, 367)
        For Each Column As String In {"Elevation", "Area", "Incremental Volume", "Cumulative Volume"}
            lvTable.Columns.Add(Column, 118)
        Next
        Controls.AddRange({New Label With {.Text = "Surface:", .Location = New Point(12, 15), .AutoSize = True}, cboSurface, chkObjectsOnly, chkRemain, chkLayer, txtLayer, lvTable, btnCalculate, btnHelp,
                           New Button With {.Text = "Close", .Location = New Point(417, 332), .DialogResult = DialogResult.Cancel}})
        AddHandler btnHelp.Click, Sub() AeccC3DCOM.OpenHelp("AeccHF_StageStorage")
        ' The list is filled once, from the surfaces in the drawing when the form is built.
        For Each Surf As AeccSurface In New AeccApplication().ActiveDocument.Surfaces
            cboSurface.Items.Add(Surf.Name)
        Next
    End Sub

    Private Sub btnCalculate_Click(sender As Object, e As EventArgs) Handles btnCalculate.Click
        ' Clearing first leaves the table empty after a failed calculation instead of showing old
        ' rows.
        lvTable.Items.Clear()
        Dim Rows As List(Of Double()) = Nothing
        If (cboSurface.SelectedIndex >= 0) Then
            ' With no surface chosen, Rows stays Nothing, so the same message covers that case and
            ' a surface with too few elevations.
            Rows = CalculateStageStorage(cboSurface.Text, chkObjectsOnly.Checked, chkRemain.Checked, chkLayer.Checked, txtLayer.Text)
        End If
        If (Rows Is Nothing) Then
            MsgBox("Select a surface whose contours lie at two or more elevations.", MsgBoxStyle.Exclamation, C3DFuncs.GetCivilAppName())
            Exit Sub
        End If

        Dim AreaPrecision, ElevationPrecision, VolumePrecision As Integer
        Call New AeccC3DCOM().GetSurfacePrecisions(AreaPrecision, ElevationPrecision, VolumePrecision)
        For Each Row As Double() In Rows
            ' FormatNumber gives each column the drawing's number of digits after the decimal
            ' point: elevation, area, and then both volumes.
            lvTable.Items.Add(New ListViewItem({FormatNumber(Row(0), ElevationPrecision), FormatNumber(Row(1), AreaPrecision),
                                                FormatNumber(Row(2), VolumePrecision), FormatNumber(Row(3), VolumePrecision)}))
        Next
    End Sub

    ''' <summary>
    ''' Per elevation, lowest first: elevation, largest area, incremental volume by average end
    ''' area, cumulative volume. Nothing for fewer than two elevations.
    ''' </summary>
    Public Shared Function CalculateStageStorage(SurfaceName As String, bExtractAsAutoCADObjectsOnly As Boolean, bRemainPolyline As Boolean, bChangeLayerName As Boolean, LayerName As String) As List(Of Double())
        Dim Plines As New List(Of CoreStuff.PlineData)
        Call New AeccC3DCOM().GetSurfaceContours(SurfaceName, bExtractAsAutoCADObjectsOnly, bRemainPolyline, bChangeLayerName, LayerName, Plines)
        ' SortedDictionary keeps the elevations in ascending order, which the volume loop below
        ' depends on, and holds one area per elevation.
        Dim Areas As New SortedDictionary(Of Double, Double)
        For Each PLD As CoreStuff.PlineData In Plines
            Dim Area As Double = 0
            ' TryGetValue leaves Area at 0 for a new elevation, so the first polyline's area is
            ' taken; later ones at the same elevation keep the larger, so a pond of 900 beats an
            ' island of 16.
            Areas.TryGetValue(PLD.Elevation, Area)
            Areas(PLD.Elevation) = Math.Max(Area, PLD.Area)
        Next
        ' One elevation gives no depth to integrate over, so the caller gets Nothing.
        If (Areas.Count < 2) Then
            Return Nothing
        End If

        Dim Rows As New List(Of Double())
        ' Seeding with the lowest elevation and zero area makes the first row's incremental volume
        ' (0 + A) / 2 * 0 = 0.
        Dim Previous As Double() = {Areas.Keys.First(), 0, 0, 0}
        For Each Stage As KeyValuePair(Of Double, Double) In Areas
            ' Average end area: for 400 at 100 and 900 at 101, (400 + 900) / 2 * 1 = 650; then
            ' 1600 at 102 adds 1250, for a cumulative 1900.
            Dim Incremental As Double = (Previous(1) + Stage.Value) / 2 * (Stage.Key - Previous(0))
            ' A fresh array per row keeps each stored row from changing when Previous is replaced.
            Previous = {Stage.Key, Stage.Value, Incremental, Previous(3) + Incremental}
            Rows.Add(Previous)
        Next
        Return Rows
    End Function

End Class
