' Reads data from the active Civil 3D drawing through its COM interop. Surface contours become
' lists of 2D points with area and elevation, and the ambient surface precisions come back through
' ByRef arguments. GetSurfaceContours walks the surface's contour entities and the contour
' polylines it extracts, and turns each polyline into a PlineData through
' ConvertCOMPolylineToPlineData. Each Civil 3D method opens its own AeccApplication and active
' document and keeps no state between calls. Errors are reported by a False return rather than an
' exception.
Imports Autodesk.AECC.Interop.Land
Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common

Public Class AeccC3DCOM

#Region "Surface Core Interface"

    ''' <summary>
    ''' Appends contour geometry of the named surface to Plines, and can move the polylines it
    ''' extracts to LayerName or delete them. Plines must already exist: when it is Nothing the
    ''' method returns False without touching the drawing. Entries already in the list are kept.
    ''' </summary>
    Public Function GetSurfaceContours(SurfaceName As String, bExtractAsAutoCADObjectsOnly As Boolean, bRemainPolyline As Boolean, bChangeLayerName As Boolean, LayerName As String, ByRef Plines As List(Of AeccHydroFeaturesLib.CoreStuff.PlineData)) As Boolean
        ' Holds the outcome of the last polyline conversion, so True means that conversion worked,
        ' not that every entity was collected. Any exception from the Civil 3D calls sets it back
        ' to False.
        Dim bSuccess As Boolean = False

        If (Not Plines Is Nothing) Then
            Try

                ' Get the active Civil 3D Application
                Dim AeccApp As New AeccApplication
                If Not AeccApp Is Nothing Then
                    ' Get the active Civil 3D Document
                    Dim AeccDoc As AeccDocument = AeccApp.ActiveDocument
                    If Not AeccDoc Is Nothing Then

                        ' Get the Surfaces instance of the Active Document
                        Dim CivSurfs As AeccSurfaces = AeccDoc.Surfaces
                        If Not CivSurfs Is Nothing Then
                            ' Use the Surface Name to retrieve the Surface within the Surfaces Root object.
                            Dim Surf As AeccSurface = CivSurfs(SurfaceName)

                            ' Ensure that the Surface contours are being exported to the appropriate layer.
                            If (bChangeLayerName = True) Then
                                AeccHydroFeaturesLib.CoreStuff.EnsureLayer(LayerName)
                            End If

                            Dim bResults As Boolean = False

                            ' When only drawing objects are wanted, the contour entities are
                            ' skipped and extraction always runs. Otherwise extraction runs only
                            ' if the list is non-empty afterwards, and that count includes entries
                            ' the caller passed in.
                            If (bExtractAsAutoCADObjectsOnly = False) Then
                                ' Loop through each of the surface contours and collect their Plines.
                                For Each Contour As AeccSurfaceContour In Surf.Contours
                                    For Each e As Object In Contour.ContourEntities
                                        Dim PLD As New AeccHydroFeaturesLib.CoreStuff.PlineData
                                        bSuccess = ConvertCOMPolylineToPlineData(e, PLD)
                                        If bSuccess Then
                                            Plines.Add(PLD)
                                        End If
                                    Next
                                Next
                                bResults = (Plines.Count <> 0)
                            Else
                                bResults = True
                            End If

                            ' Both extractions cover the full elevation range from the surface
                            ' statistics, MinElevation to MaxElevation, and differ only in their
                            ' second argument.
                            If bResults Then

                                ' Extract the Surface Polylines of the Major Interval contours from the Civil 3D Surfaces object.
                                Dim MajorContours() As Object = Surf.ExtractContour(1, 4, Surf.Statistics.MinElevation, Surf.Statistics.MaxElevation)
                                If Not MajorContours Is Nothing Then
                                    For Each Pline As AcadLWPolyline In MajorContours
                                        Dim PLD As New AeccHydroFeaturesLib.CoreStuff.PlineData
                                        bSuccess = ConvertCOMPolylineToPlineData(Pline, PLD)
                                        If bSuccess Then
                                            Plines.Add(PLD)
                                        End If
                                        ' The layer changes after the data is copied, so PlineData
                                        ' is unaffected, and EnsureLayer has already been called
                                        ' for the same name above.
                                        If bChangeLayerName = True Then
                                            Pline.Layer = LayerName
                                        End If
                                    Next
                                    ' Extract the Surface Polylines of the Minor Interval contours from the Civil 3D Surfaces object.
                                    Dim MinorContours() As Object = Surf.ExtractContour(1, 5, Surf.Statistics.MinElevation, Surf.Statistics.MaxElevation)
                                    If Not MinorContours Is Nothing Then
                                        For Each Pline As AcadLWPolyline In MinorContours
                                            Dim PLD As New AeccHydroFeaturesLib.CoreStuff.PlineData
                                            bSuccess = ConvertCOMPolylineToPlineData(Pline, PLD)
                                            If bSuccess Then
                                                Plines.Add(PLD)
                                            End If
                                            If bChangeLayerName = True Then
                                                Pline.Layer = LayerName
                                            End If
                                        Next
                                    End If

                                    ' Delete the extracted copies of the Major and Minor contours from the AutoCAD Database.
                                    If bRemainPolyline = False Then
                                        ' Deleting removes only the drawing objects; their area,
                                        ' elevation and points are already in Plines, so the
                                        ' returned data is the same either way.
                                        For Each pline As AcadLWPolyline In MajorContours
                                            pline.Delete()
                                        Next
                                        ' If() substitutes an empty array so a Nothing minor
                                        ' result skips the loop; the major array cannot be Nothing
                                        ' inside this block.
                                        For Each pline As AcadLWPolyline In If(MinorContours, {})
                                            pline.Delete()
                                        Next
                                    End If

                                End If
                            End If

                        End If
                    End If
                End If

            Catch exc As Exception
                bSuccess = False
            End Try
        End If

        Return bSuccess
    End Function

    ''' <summary>
    ''' Reads the area, elevation and volume precision from the drawing's ambient surface settings.
    ''' The outputs are assigned in that order, so if a later read throws, earlier arguments may
    ''' already be overwritten while False is returned.
    ''' </summary>
    Public Function GetSurfacePrecisions(ByRef AreaPrecision As Integer, ByRef ElevationPrecision As Integer, ByRef VolumePrecision As Integer) As Boolean
        Dim bSuccess As Boolean = False

        Try

            ' Get the active Civil 3D Application
            Dim AeccApp As New AeccApplication
            If Not AeccApp Is Nothing Then
                ' Get the active Civil 3D Document
                Dim AeccDoc As AeccDocument = AeccApp.ActiveDocument
                If Not AeccDoc Is Nothing Then
                    AreaPrecision = AeccDoc.Settings.SurfaceSettings.AmbientSettings.AreaSettings.Precision.Value
                    ElevationPrecision = AeccDoc.Settings.SurfaceSettings.AmbientSettings.ElevationSettings.Precision.Value
                    VolumePrecision = AeccDoc.Settings.SurfaceSettings.AmbientSettings.VolumeSettings.Precision.Value
                    bSuccess = True
                End If
            End If

        Catch exc As Exception
            bSuccess = False
        End Try

        Return bSuccess
    End Function

    ''' <summary>
    ''' Copies a lightweight polyline's area, elevation and vertices into PlineDataObj. Returns
    ''' False and changes nothing when Pline is Nothing, and returns False if reading the polyline
    ''' throws.
    ''' </summary>
    Public Function ConvertCOMPolylineToPlineData(Pline As AcadLWPolyline, ByRef PlineDataObj As AeccHydroFeaturesLib.CoreStuff.PlineData) As Boolean
        Dim bSuccess As Boolean = False

        If (Not Pline Is Nothing) Then
            Try

                ' Gather the Polyline Area and Elevation properties and assign them to the new Polyline data object.
                PlineDataObj.Area = Pline.Area
                PlineDataObj.Elevation = Pline.Elevation

                ' Clearing an existing list keeps vertices from an earlier use of the object out
                ' of the new result.
                If (PlineDataObj.Coordinates Is Nothing) Then
                    ' Define the new Polyline's Coordinates dataset.
                    PlineDataObj.Coordinates = New List(Of List(Of Double))
                Else
                    PlineDataObj.Coordinates.Clear()
                End If

                Dim dArr As Double() = {0.0, 0.0, 0.0}
                Dim ict As Integer = 0
                ' Coordinates is a flat X,Y sequence. ict counts 0, 1 and wraps at 2, so only the
                ' first two slots of dArr are used. For 1,2,3,4 the points [1,2] and [3,4] are
                ' added, and an unpaired trailing value would be ignored.
                For Each dbl As Double In Pline.Coordinates
                    dArr(ict) = dbl
                    ict += 1
                    If (ict = 2) Then
                        ict = 0
                        ' A fresh list per vertex is needed because dArr is overwritten by the
                        ' next pair.
                        Dim Pt2d As New List(Of Double)
                        Pt2d.Add(dArr(0))
                        Pt2d.Add(dArr(1))
                        PlineDataObj.Coordinates.Add(Pt2d)
                    End If
                Next

                bSuccess = True
            Catch exc As Exception
                bSuccess = False
            End Try
        End If

        Return bSuccess
    End Function

#End Region

#Region "Utility Functions"

    ''' <summary>
    ''' Shared, so it is callable without an instance. Any exception from the help call is
    ''' swallowed, so a help failure never reaches the caller.
    ''' </summary>
    Public Shared Sub OpenHelp(topic As String)
        Try
            Call Global.Autodesk.AutoCAD.ApplicationServices.Application.InvokeHelp(String.Empty, topic)
        Catch Exc As Exception

        End Try
    End Sub


#End Region

End Class
