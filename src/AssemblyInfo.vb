Imports System.Reflection
Imports Info = AeccHydroFeatures.Autodesk.Aecc.AssemblyInformation

<Assembly: AssemblyCompany(Info.CompanyName)>
<Assembly: AssemblyProduct(Info.ProductName)>
<Assembly: AssemblyCopyright(Info.CopyrightNotice)>
<Assembly: AssemblyTrademark(Info.LegalTrademarks)>
<Assembly: AssemblyDescription(Info.Comments)>
<Assembly: AssemblyFileVersion(Info.FileVersion)>
<Assembly: AssemblyInformationalVersion(Info.ProductVersion)>
