Namespace Autodesk.Aecc
    Friend Module AssemblyInformation

#Region "BUILDINFO"
        Public Const BuildTag As String = "C3D_16SP3_Prod64_1132.0"
        Public Const Comments As String = "" ' This should generally be left empty
        Public Const CompanyName As String = "Example Software, Inc."
        Public Const ProductName As String = "AutoCAD Civil 3D"
        ''' <summary>
        ''' ProductVersion and FileVersion carry the same value.
        ''' </summary>
        Public Const ProductVersion As String = "10.5.1132.0"
        Public Const LegalTrademarks As String = ""
        Public Const CopyrightNotice As String = "©Example Software, Inc. 1998-2016. All rights reserved."
        Public Const FileVersion As String = "10.5.1132.0"
#End Region

    End Module
End Namespace
