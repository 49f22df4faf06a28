' Stand-in for the CAD host's COM objects: the one open drawing and the members the plug-in
' calls. The drawing file is these classes written as XML by XmlSerializer.
Imports System.Xml.Serialization
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AutoCAD.Interop.Common

Namespace Autodesk.AECC.Interop.UiLand

    Public Class AeccApplication
        Public Shared Drawing As AeccDocument

        Public Function ActiveDocument() As AeccDocument
            Return Drawing
        End Function
    End Class

    <XmlRoot("Drawing")>
    Public Class AeccDocument
        <XmlArrayItem("Layer")> Public Layers As New AcadLayers
        Public Settings As AeccSettings
        <XmlArrayItem("Surface")> Public Surfaces As New AeccSurfaces
        <XmlArrayItem("Alignment")> Public Alignments As New List(Of AeccAlignment)
        <XmlArrayItem("Polyline")> Public ModelSpace As New AcadModelSpace

        Public Shared Function Open(path As String) As AeccDocument
            Using Reader As New IO.StreamReader(path)
                Return New XmlSerializer(GetType(AeccDocument)).Deserialize(Reader)
            End Using
        End Function

        Public Sub Save(path As String)
            Using Writer As New IO.StreamWriter(path)
                Call New XmlSerializer(GetType(AeccDocument)).Serialize(Writer, Me)
            End Using
        End Sub
    End Class

End Namespace

Namespace Autodesk.AECC.Interop.Land

    Public Class AeccSurfaces
        Inherits List(Of AeccSurface)

        Default Public Overloads ReadOnly Property Item(name As String) As AeccSurface
            Get
                Return Find(Function(s) s.Name = name)
            End Get
        End Property
    End Class

    ''' <summary>A surface: its contour data and its own major and minor contour lines.</summary>
    Public Class AeccSurface
        <XmlAttribute> Public Name As String
        <XmlElement("Contour")> Public Contours As New List(Of AeccSurfaceContour)
        <XmlArrayItem("Polyline")> Public Majors, Minors As New List(Of AcadLWPolyline)

        Public Function Statistics() As AeccSurfaceStatistics
            Dim Elevations = Majors.Concat(Minors).Select(Function(p) p.Elevation)
            Return New AeccSurfaceStatistics With {.MinElevation = Elevations.Min(), .MaxElevation = Elevations.Max()}
        End Function

        ''' <summary>Copies of the majors (4) or minors (5) in range, added to model space; Nothing if none.</summary>
        Public Function ExtractContour(orientation As Integer, type As Integer, min As Double, max As Double) As Object()
            Dim Copies As AcadLWPolyline() = If(type = 4, Majors, Minors).Where(Function(p) p.Elevation >= min AndAlso p.Elevation <= max).
                Select(Function(p) New AcadLWPolyline With {.Coordinates = p.Coordinates, .Elevation = p.Elevation, .Layer = p.Layer}).ToArray()
            AeccApplication.Drawing.ModelSpace.AddRange(Copies)
            Return If(Copies.Any(), Copies, Nothing)
        End Function
    End Class

    Public Class AeccSurfaceStatistics
        Public MinElevation, MaxElevation As Double
    End Class

    Public Class AeccSurfaceContour
        <XmlElement("Polyline")> Public ContourEntities As List(Of AcadLWPolyline)
    End Class

    Public Class AeccSettings
        Public SurfaceSettings, AmbientSettings, AreaSettings, ElevationSettings, VolumeSettings, Precision As AeccSettings
        <XmlAttribute> Public Value As Integer
    End Class

    ''' <summary>An alignment: centerline vertices as flat X,Y, sample lines' points as flat X,Y,Z.</summary>
    Public Class AeccAlignment
        <XmlAttribute> Public Name As String
        <XmlAttribute> Public Vertices As Double()
        <XmlElement("SampleLine")> Public SampleLines As List(Of AeccSampleLine)
    End Class

    Public Class AeccSampleLine
        <XmlAttribute> Public Station As Double
        <XmlAttribute> Public Points As Double()
    End Class

End Namespace

Namespace Autodesk.AutoCAD.Interop.Common

    Public Class AcadLWPolyline
        <XmlAttribute> Public Coordinates As Double()
        <XmlAttribute> Public Elevation As Double
        <XmlAttribute> Public Layer As String = "0"

        ''' <summary>The area enclosed by the vertices (shoelace formula).</summary>
        Public Function Area() As Double
            Dim C As Double() = Coordinates
            Dim n As Integer = C.Length \ 2
            Return Math.Abs(Enumerable.Range(0, n).Sum(Function(i) C(2 * i) * C(2 * ((i + 1) Mod n) + 1) - C(2 * ((i + 1) Mod n)) * C(2 * i + 1))) / 2
        End Function

        Public Sub Delete()
            AeccApplication.Drawing.ModelSpace.Remove(Me)
        End Sub
    End Class

    Public Class AcadModelSpace
        Inherits List(Of AcadLWPolyline)

        Public Function AddLightWeightPolyline(VerticesList As Double()) As AcadLWPolyline
            ' A polyline added here starts on layer 0 until its caller sets Layer; AutoCAD puts a
            ' new object on the drawing's current layer instead.
            Dim Pline As New AcadLWPolyline With {.Coordinates = VerticesList}
            Add(Pline)
            Return Pline
        End Function
    End Class

    Public Class AcadLayer
        <XmlAttribute> Public Name As String
    End Class

    Public Class AcadLayers
        Inherits List(Of AcadLayer)

        Public Overloads Sub Add(Name As String)
            Add(New AcadLayer With {.Name = Name})
        End Sub
    End Class

End Namespace
