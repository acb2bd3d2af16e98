namespace Simulation.Business.Interfaces
{
    /// <summary>
    /// Simulation switch of a function block: the value that turns the simulation off.
    /// </summary>
    public static class ProfibusSimulationEnabledValues
    {
        public const int NO = 0;
    }

    /// <summary>
    /// Quality part of a Profibus PA status (bits 7 and 6 of the status byte); 0 is bad.
    /// </summary>
    public static class ProfibusQualityValues
    {
        public const int ProfibusQuality_BAD = 0;
    }

    /// <summary>
    /// Sub-status part of a Profibus PA status; 0 is non-specific.
    /// </summary>
    public static class ProfibusStatusValues
    {
        public const int ProfibusStatus_NON_SPECIFIC = 0;
    }
}
