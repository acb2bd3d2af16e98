using System.Reflection;
using System.Resources;
using System.Runtime.InteropServices;
using System.Windows;

[assembly: AssemblyTitle(Copyright.AssemblyTitle)]
[assembly: AssemblyDescription(Copyright.AssemblyDescription)]
[assembly: AssemblyConfiguration(Copyright.AssemblyConfiguration)]
[assembly: AssemblyCompany(Copyright.AssemblyCompany)]
[assembly: AssemblyProduct(Copyright.AssemblyProduct)]
[assembly: AssemblyCopyright(Copyright.AssemblyCopyright)]
[assembly: AssemblyTrademark(Copyright.AssemblyTrademark)]
[assembly: AssemblyCulture(Copyright.AssemblyCulture)]
[assembly: AssemblyVersion(Copyright.AssemblyVersion)]
[assembly: NeutralResourcesLanguage("en-US", UltimateResourceFallbackLocation.MainAssembly)]
[assembly: ComVisible(false)]
