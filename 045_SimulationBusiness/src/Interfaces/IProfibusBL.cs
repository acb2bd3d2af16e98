/*
 * Defines the read and write calls for simulation values, both reporting back through a delegate
 * rather than a return value. A read hands over a ProfibusSimulationData, which has no fields, so
 * the receiver casts it to the AI, TOT or AO subclass.
 */
namespace Simulation.Business.Interfaces
{
    public interface IProfibusBL
    {
        void ReadSimulationData(ReadSimulationDataResultCallback resultCallback);
        void WriteSimulationValues(ProfibusSimulationValues simulationValues, WriteSimulationValuesResultCallback resultCallback);
    }

    public enum SimulationType { AnalogInput, Totalizer, AnalogOutput };

    /// <summary>
    /// Being a struct, it is copied when passed to WriteSimulationValues. Changes made after the
    /// call do not reach the written values, and the int fields carry no range checks here.
    /// </summary>
    public struct ProfibusSimulationValues
    {
        public int targetMode;
        public double simulationValue;
        public int simulationQuality;
        public int simulationStatus;
        public int simulationEnabled;
        public double fboutValue;
        public int fboutQuality;
        public int fboutStatus;
    }

    public delegate void ReadSimulationDataResultCallback(bool operationSucceeded, ProfibusSimulationData simulationData);
    public delegate void WriteSimulationValuesResultCallback(bool operationSucceeded);
}
