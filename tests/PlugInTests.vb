Imports System.IO
Imports System.Reflection
Imports AeccHydroFeatures
Imports AeccHydroFeaturesLib.CoreStuff
Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Runtime
Imports Xunit

Public Class PlugInTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test reads a fresh copy of Pond.xml, and
    ''' its changes to the drawing do not reach other tests.
    ''' </summary>
    Private ReadOnly Drawing As AeccDocument = AeccDocument.Open("Pond.xml")
    Private ReadOnly TempFile As String = Path.GetTempPath() & Guid.NewGuid().ToString()
    Private ErrMsg As String = ""

    Public Sub New()
        ' Every New AeccApplication().ActiveDocument in the plug-in returns this copy.
        AeccApplication.Drawing = Drawing
    End Sub

    <Fact>
    Public Sub LoadFindsTheApplicationAndTheThreeCommands()
        Dim Types As Type() = GetType(AeccC3DCOM).Assembly.GetTypes()
        Assert.Contains(Types, Function(t) GetType(IExtensionApplication).IsAssignableFrom(t))
        ' The command names must be exactly these three, in this order.
        Assert.Equal({"AeccStageStorage", "AeccExportHECRAS", "AeccImportHECRAS"},
                     From t In Types From m In t.GetMethods() Let a = m.GetCustomAttribute(Of CommandMethodAttribute)() Where a IsNot Nothing Select a.GlobalName)
    End Sub

    <Fact>
    Public Sub StageStorageRowsByAverageEndArea()
        ' At 101 the pond's 900 wins over the island's 16.
        Assert.Equal({({100.0, 400, 0, 0}), ({101.0, 900, 650, 650}), ({102.0, 1600, 1250, 1900}), ({103.0, 2500, 2050, 3950}), ({104.0, 3600, 3050, 7000})},
                     AeccStagedStorage.CalculateStageStorage("Pond", False, False, False, ""))
        ' Dropping all minors and two majors leaves contours at fewer than two elevations, so the
        ' result must be Nothing.
        Drawing.Surfaces(0).Minors.Clear()
        Drawing.Surfaces(0).Majors.RemoveRange(1, 2)
        Assert.Null(AeccStagedStorage.CalculateStageStorage("Pond", True, False, False, ""))
    End Sub

    <Fact>
    Public Sub SurfaceContoursDeletedOrKeptOnTheLayer()
        Dim Plines As New List(Of PlineData)
        Assert.True(New AeccC3DCOM().GetSurfaceContours("Pond", True, False, False, "", Plines))
        Assert.Equal({100.0, 102, 104, 101, 101, 103}, Plines.Select(Function(p) p.Elevation))
        ' With bRemainPolyline False, nothing extracted is left in model space.
        Assert.Empty(Drawing.ModelSpace)
        Plines.Clear()
        Assert.True(New AeccC3DCOM().GetSurfaceContours("Pond", False, True, True, "POND", Plines))
        ' With the first flag False, two more polylines, at 100 and 104, come ahead of the six
        ' from the first call.
        Assert.Equal({100.0, 104, 100, 102, 104, 101, 101, 103}, Plines.Select(Function(p) p.Elevation))
        ' Keeping the polylines and changing the layer leaves six polylines on POND in model
        ' space.
        Assert.Equal(6, Drawing.ModelSpace.FindAll(Function(p) p.Layer = "POND").Count)
        ' The drawing starts with two layers, so POND becomes the third.
        Assert.Equal("POND", Drawing.Layers(2).Name)
        Drawing.Surfaces(0).Minors.Clear()
        Assert.True(New AeccC3DCOM().GetSurfaceContours("Pond", True, False, False, "", Plines))
    End Sub

    <Fact>
    Public Sub SurfacePrecisionsFromTheSettings()
        Dim Area, Elevation, Volume As Integer
        Assert.True(New AeccC3DCOM().GetSurfacePrecisions(Area, Elevation, Volume))
        Assert.Equal("2 2 1", $"{Area} {Elevation} {Volume}")
    End Sub

    <Fact>
    Public Sub PolylineToDataTakesXYPairs()
        Dim PLD As New PlineData With {.Coordinates = New List(Of List(Of Double)) From {New List(Of Double) From {9, 9}}}
        ' The odd trailing 7 is dropped, leaving (0,0), (4,0), (4,3); the shoelace area of that
        ' triangle is 4 * 3 / 2 = 6, and the earlier {9, 9} entry is replaced, not kept.
        Assert.True(New AeccC3DCOM().ConvertCOMPolylineToPlineData(New AcadLWPolyline With {.Coordinates = {0, 0, 4, 0, 4, 3, 7}, .Elevation = 5}, PLD))
        Assert.Equal("0 0, 4 0, 4 3 @5 6", String.Join(", ", PLD.Coordinates.Select(Function(c) String.Join(" ", c))) & $" @{PLD.Elevation} {PLD.Area}")
        Assert.False(New AeccC3DCOM().ConvertCOMPolylineToPlineData(Nothing, PLD))
    End Sub

    <Fact>
    Public Sub ExportWritesTheGeometryFile()
        Assert.True(AlignToHECRAS.ExportAlignment("Creek", "Bear", "Upper", TempFile, ErrMsg))
        ' Only the start of the file, through the first cross-section, is checked; station 50
        ' comes first, and its cut line is its first and last sample points.
        Assert.StartsWith("BEGIN HEADER:
NUMBER OF REACHES: 1
NUMBER OF CROSS-SECTIONS: 2
END HEADER:
BEGIN STREAM NETWORK:
ENDPOINT: 0, 200, 0, 1
ENDPOINT: 200, 200, 0, 2
REACH:
STREAM ID: Bear
REACH ID: Upper
FROM POINT: 1
TO POINT: 2
CENTERLINE:
0, 200
100, 210
200, 200
END:
END STREAM NETWORK:
BEGIN CROSS-SECTIONS:
CROSS-SECTION:
STREAM ID: Bear
REACH ID: Upper
STATION: 50
CUT LINE:
50, 190
50, 220
SURFACE LINE:
50, 190, 12.5
50, 205, 10
50, 220, 13
END:
CROSS-SECTION:", File.ReadAllText(TempFile))
    End Sub

    <Fact>
    Public Sub ExportRefusesEmptyNamesAndAlignmentsWithoutSampleLines()
        Assert.False(AlignToHECRAS.ExportAlignment("Creek", "", "Upper", TempFile, ErrMsg))
        ' This runs after the empty-river refusal, so the sample-line check is reached on its own.
        Drawing.Alignments(0).SampleLines.Clear()
        Assert.False(AlignToHECRAS.ExportAlignment("Creek", "Bear", "Upper", TempFile, ErrMsg))
        ' Neither refusal may create the file.
        Assert.False(File.Exists(TempFile))
    End Sub

    <Fact>
    Public Sub ImportDrawsEachWaterLevelAlongTheCutLine()
        ' A section with a cut line but no water elevation; its cut line must not carry over into
        ' the next section.
        Dim Skipped As String = "CROSS-SECTION:
CUT LINE:
0, 5
10, 5, 1
END:"
        File.WriteAllText(TempFile, Skipped & "
CROSS-SECTION:
CUT LINE:
0, 0
10, 0, 1
WATER ELEVATION: 5, 6.5
END:")
        Assert.Equal(2, AeccHECRASImport.ImportWaterLevels(TempFile, "WL", ErrMsg))
        ' One polyline per elevation, both along 0,0 to 10,0; the 1 on the second cut line row is
        ' dropped.
        Assert.Equal({"0 0 10 0 @5 WL", "0 0 10 0 @6.5 WL"}, Drawing.ModelSpace.Select(Function(p) String.Join(" ", p.Coordinates) & $" @{p.Elevation} {p.Layer}"))
        Assert.Equal("WL", Drawing.Layers(2).Name)
        File.WriteAllText(TempFile, Skipped)
        ' With only the skipped section, no polyline is drawn and no XS layer is made.
        Assert.Equal(0, AeccHECRASImport.ImportWaterLevels(TempFile, "XS", ErrMsg))
        Assert.Equal(2, Drawing.ModelSpace.Count)
        Assert.Equal(3, Drawing.Layers.Count)
    End Sub

    <Fact>
    Public Sub HelpAndFloatingWindowsReachTheHost()
        Dim Out As New StringWriter
        ' The stub's help writes to the console, so the output is captured to check the topic.
        Console.SetOut(Out)
        AeccC3DCOM.OpenHelp("AeccHF_StageStorage")
        Assert.Equal("Help: AeccHF_StageStorage", Out.ToString().Trim())
        ' There is no assertion here; the call only has to return without throwing.
        AeccShowCommonDialogs.EnableFloatingWindow(False)
    End Sub

    <Fact>
    Public Sub BuildMetadataBecomesTheAssemblyAttributes()
        Dim PlugIn As Assembly = GetType(AeccC3DCOM).Assembly
        ' These values reach the assembly through the attributes in AssemblyInfo.vb.
        Assert.Equal("Example Software, Inc.", PlugIn.GetCustomAttribute(Of AssemblyCompanyAttribute)().Company)
        Assert.Equal("10.5.1132.0", PlugIn.GetCustomAttribute(Of AssemblyInformationalVersionAttribute)().InformationalVersion)
    End Sub

End Class
