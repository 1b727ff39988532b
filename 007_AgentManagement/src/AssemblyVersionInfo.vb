Imports System
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Diagnostics

' General Information about an assembly is controlled through the following 
' set of attributes. Change these attribute values to modify the information
' associated with an assembly.

<Assembly: AssemblyTitle("PrinterDCA")> 
<Assembly: AssemblyDescription("")> 
<Assembly: AssemblyCompany("DalmeBex Inc.")> 
<Assembly: AssemblyProduct("PrinterDCA")> 
<Assembly: AssemblyCopyright("Copyright © DalmeBex International Inc. 2008-2015")> 
<Assembly: AssemblyTrademark("")> 

'The following GUID is for the ID of the typelib if this project is exposed to COM
<Assembly: Guid("EEBC3B81-94C7-491A-8110-30B6E6D46C68")> 

' Version information for an assembly consists of the following four values:
'
'   Major Version
'   Minor Version 
'   Build Number
'   Revision
'
' You can specify all the values or you can default the Build and Revision Numbers 
' by using the '*' as shown below:
' <Assembly: AssemblyVersion("1.0.*")> 

<Assembly: AssemblyVersion("4.4.15.30611")> 
<Assembly: AssemblyFileVersion("4.4.15.30611")> 
Public Class AssemblyVersionInfo
    Private m_version As Version

    Public Sub New()
        Dim currentAssembly As [Assembly] = [Assembly].GetExecutingAssembly()
        Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(currentAssembly.Location)
        m_version = New Version(fvi.FileMajorPart, fvi.FileMinorPart, fvi.FileBuildPart, fvi.FilePrivatePart)
    End Sub

    Public ReadOnly Property AssemblyVersion() As Version
        Get
            Return m_version
        End Get
    End Property
End Class
