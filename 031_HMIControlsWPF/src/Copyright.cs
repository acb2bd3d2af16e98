/// <summary>
/// The assembly attributes of HMI.Controls.WPF (AssemblyInfo.cs).
/// </summary>
internal static class Copyright
{
    public const string AssemblyTitle = "HMI.Controls.WPF";
    public const string AssemblyDescription = "WPF containers and controls of the HMI plug-ins";
    public const string AssemblyConfiguration = "";
    public const string AssemblyCompany = CompanyProfiles.CompanyProfiles.AssemblyCompany;
    public const string AssemblyProduct = "HMI";
    public const string AssemblyCopyright = CompanyProfiles.CompanyProfiles.AssemblyCopyright;
    public const string AssemblyTrademark = "";
    /// <summary>
    /// An empty culture marks the main assembly, not a satellite resource assembly.
    /// </summary>
    public const string AssemblyCulture = "";
    public const string AssemblyVersion = "1.0.0.0";
}
