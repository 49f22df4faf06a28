Imports Autodesk.AECC.Interop.UiLand
Imports Autodesk.AutoCAD.Interop.Common

Namespace Global.AeccHydroFeaturesLib

    Public Class CoreStuff

        Public Class PlineData
            Public Property Area As Double
            Public Property Elevation As Double
            Public Property Coordinates As List(Of List(Of Double))
        End Class

        ''' <summary>Makes the layer in the active drawing unless it is there.</summary>
        Public Shared Sub EnsureLayer(LayerName As String)
            Dim AeccDoc As AeccDocument = New AeccApplication().ActiveDocument
            For Each Layer As AcadLayer In AeccDoc.Layers
                If String.Compare(Layer.Name, LayerName, True) = 0 Then Exit Sub
            Next
            AeccDoc.Layers.Add(LayerName)
        End Sub

    End Class

    Public Class C3DFuncs

        ''' <summary>The product name: the caption of the plug-in's message boxes.</summary>
        Public Shared Function GetCivilAppName() As String
            Return AeccHydroFeatures.Autodesk.Aecc.AssemblyInformation.ProductName
        End Function

    End Class

End Namespace
