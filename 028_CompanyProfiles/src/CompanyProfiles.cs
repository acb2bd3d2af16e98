namespace CompanyProfiles {
  public class CompanyProfiles {
    /// <summary>
    /// Consts compile into callers, so rebuild them after any change.
    /// </summary>
    public const string AssemblyCompany = "KESTREL";
public const string AssemblyCopyright = "Copyright © 2020 Kestrel Devices Ltd";
    public CompanyProfiles() {
    }
  }
}
