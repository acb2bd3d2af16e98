using System.Reflection;

// The UIP's settings and logs go to CommonApplicationData\<Company>\<Title>.
[assembly: AssemblyTitle("HMI.Runtime.FDI")]
[assembly: AssemblyCompany(CompanyProfiles.CompanyProfiles.AssemblyCompany)]
