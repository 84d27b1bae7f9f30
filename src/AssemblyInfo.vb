Imports System.Reflection

<Assembly: AssemblyTitle(AssemblyInfoDefaults.AssemblyProduct)>
<Assembly: AssemblyConfiguration(AssemblyInfoDefaults.AssemblyConfiguration)>
<Assembly: AssemblyCompany(AssemblyInfoDefaults.AssemblyCompany)>
<Assembly: AssemblyProduct(AssemblyInfoDefaults.AssemblyProduct)>
<Assembly: AssemblyCopyright(AssemblyInfoDefaults.AssemblyCopyright)>
<Assembly: AssemblyTrademark(AssemblyInfoDefaults.AssemblyTrademark)>
<Assembly: AssemblyVersion(AssemblyInfoDefaults.AssemblyVersion)>
<Assembly: AssemblyFileVersion(AssemblyInfoDefaults.AssemblyFileVersion)>
<Assembly: AssemblyInformationalVersion(AssemblyInfoDefaults.AssemblyInformationalVersion)>
