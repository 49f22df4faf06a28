Imports System.Globalization
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiLand

''' <summary>Writes an alignment and its sample lines as a HEC-RAS GIS geometry file.</summary>
Public Class AlignToHECRAS
    Inherits Form

    Private cboAlignment As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(90, 12), .Width = 250}
    Private txtRiver As New TextBox With {.Bounds = New Rectangle(90, 42, 250, 20)}
    Private txtReach As New TextBox With {.Bounds = New Rectangle(90, 72, 250, 20)}
    Private txtFile As New TextBox With {.Bounds = New Rectangle(90, 102, 250, 20)}
    Private WithEvents btnBrowse As New Button With {.Text = "Browse...", .Location = New Point(346, 100)}
    Private WithEvents btnOK As New Button With {.Text = "OK", .Location = New Point(184, 140)}
    Private btnHelp As New Button With {.Text = "Help", .Location = New Point(265, 140)}

    Public Sub New()
        Text = "Export to HEC-RAS"
        ClientSize = New Size(433, 175)
        Controls.AddRange({cboAlignment, txtRiver, txtReach, txtFile, btnBrowse, btnOK, btnHelp,
                           New Button With {.Text = "Cancel", .Location = New Point(346, 140), .DialogResult = DialogResult.Cancel}})
        AddHandler btnHelp.Click, Sub() AeccC3DCOM.OpenHelp("AeccHF_ExportHECRAS")
        ' The labels start 3 pixels below each input's top and sit 30 pixels apart, matching the
        ' inputs at 12, 42, 72 and 102.
        Dim Top As Integer = 15
        For Each Caption As String In {"Alignment:", "River:", "Reach:", "File:"}
            Controls.Add(New Label With {.Text = Caption, .Location = New Point(12, Top), .AutoSize = True})
            Top += 30
        Next
        For Each Align As AeccAlignment In New AeccApplication().ActiveDocument.Alignments
            cboAlignment.Items.Add(Align.Name)
        Next
    End Sub

    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click
        Dim FileName As String = ShowFileDlg(Me, False, "HEC-RAS GIS files (*.geo)|*.geo", "", "Export to HEC-RAS")
        If (FileName <> "") Then txtFile.Text = FileName
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim ErrMsg As String = ""
        ' The dialog closes only on success; otherwise the message shows and the fields stay open
        ' for correction.
        If ExportAlignment(cboAlignment.Text, txtRiver.Text, txtReach.Text, txtFile.Text, ErrMsg) Then
            DialogResult = DialogResult.OK
        Else
            MsgBox(ErrMsg, MsgBoxStyle.Exclamation, C3DFuncs.GetCivilAppName())
        End If
    End Sub

    ''' <summary>
    ''' An empty name or file, or an alignment without sample lines, writes nothing and returns
    ''' False with ErrMsg set.
    ''' </summary>
    Public Shared Function ExportAlignment(AlignmentName As String, River As String, Reach As String, FileName As String, ByRef ErrMsg As String) As Boolean
        ' The alignment name is not checked here; an empty or unknown one fails the lookup below.
        If (River = "" OrElse Reach = "" OrElse FileName = "") Then
            ErrMsg = "Enter the river and reach names and the file to write."
            Return False
        End If
        Dim Align As AeccAlignment = New AeccApplication().ActiveDocument.Alignments.Find(Function(a) a.Name = AlignmentName)
        ' OrElse keeps SampleLines from being read when no alignment matched.
        If (Align Is Nothing OrElse Align.SampleLines.Count = 0) Then
            ErrMsg = "Select an alignment that has sample lines."
            Return False
        End If

        ' The invariant culture writes a point as the decimal separator in any locale, the form
        ' ImportWaterLevels parses; 12.5 is written as 12.5 and 200 as 200.
        Dim Num As Func(Of Double, String) = Function(d) d.ToString(CultureInfo.InvariantCulture)
        Dim XY As Func(Of Double(), Integer, String) = Function(P, i) Num(P(i)) & ", " & Num(P(i + 1))
        Dim V As Double() = Align.Vertices
        ' V is read as flat X,Y pairs, so index 0 is the first vertex and V.Length - 2 the last;
        ' these become endpoints 1 and 2 of the single reach, e.g. {0,200, 100,210, 200,200} gives
        ' 0, 200 and 200, 200.
        Dim Geo As New List(Of String) From {"BEGIN HEADER:", "NUMBER OF REACHES: 1", "NUMBER OF CROSS-SECTIONS: " & Align.SampleLines.Count, "END HEADER:",
            "BEGIN STREAM NETWORK:", "ENDPOINT: " & XY(V, 0) & ", 0, 1", "ENDPOINT: " & XY(V, V.Length - 2) & ", 0, 2",
            "REACH:", "STREAM ID: " & River, "REACH ID: " & Reach, "FROM POINT: 1", "TO POINT: 2", "CENTERLINE:"}
        ' Stepping by 2 writes each vertex once; a trailing value without a partner is not
        ' written.
        For i As Integer = 0 To V.Length - 2 Step 2
            Geo.Add(XY(V, i))
        Next
        Geo.AddRange({"END:", "END STREAM NETWORK:", "BEGIN CROSS-SECTIONS:"})

        ' Cross-sections go out in ascending station, whatever order the sample lines are stored
        ' in.
        For Each Sample As AeccSampleLine In Align.SampleLines.OrderBy(Function(s) s.Station)
            Dim P As Double() = Sample.Points
            ' Points is read as X,Y,Z triples, so P.Length - 3 is the last point; the cut line
            ' runs from the first point to the last, e.g. 50, 190 to 50, 220 for three points.
            Geo.AddRange({"CROSS-SECTION:", "STREAM ID: " & River, "REACH ID: " & Reach, "STATION: " & Num(Sample.Station),
                          "CUT LINE:", XY(P, 0), XY(P, P.Length - 3), "SURFACE LINE:"})
            For i As Integer = 0 To P.Length - 3 Step 3
                ' Each surface point is written as X, Y, Z, e.g. 50, 205, 10.
                Geo.Add(XY(P, i) & ", " & Num(P(i + 2)))
            Next
            Geo.Add("END:")
        Next
        Geo.Add("END CROSS-SECTIONS:")
        ' The file is written only after every line is built, so a refusal above leaves no file;
        ' an existing file is replaced.
        IO.File.WriteAllLines(FileName, Geo)
        Return True
    End Function

End Class
