''' <summary>
''' Groups compile-time string constants for the assembly's version numbers, build configuration and
''' attribution text. The three version constants all carry one identical value, and the class has
''' no other members.
''' </summary>
Public Class AssemblyInfoDefaults
    Public Const AssemblyVersion As String = "4.03.00.0101"
    Public Const AssemblyFileVersion As String = "4.03.00.0101"
    Public Const AssemblyInformationalVersion As String = "4.03.00.0101"

    Public Const AssemblyConfiguration As String = "Release"
    Public Const AssemblyCompany As String = "QualaVan Systems, Inc."
    Public Const AssemblyProduct As String = "OptQuest"
    Public Const AssemblyCopyright As String = "© 2009, Fenlevio Automation.  All Rights Reserved"
    Public Const AssemblyTrademark As String = ""
End Class
