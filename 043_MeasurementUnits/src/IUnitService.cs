/*
 * Lists the kinds of measurement unit class by name and declares a service contract for them.
 * Callers fetch one unit class by its name or one unit by its code, or enumerate all unit classes
 * and all units the service exposes.
 */
using System.Collections.Generic;
using Components.Contract;

namespace MeasurementUnits
{
    public enum UnitClassName
    {
        Density,
        Frequency,
        Concentration,
        EMF,
        Resistance,
        Percent,
        Analytic,
        AngularVelocity,
        Conductance,
        Conductivity,
        Current,
        Length,
        Mass,
        MassFlow,
        MassPerVolume,
        Power,
        Pressure,
        Temperature,
        Velocity,
        Volume,
        VolumeFlow
    }

    public interface IUnitService
    {
        IMeasurementUnitClass GetUnitClass(string name);

        IEnumerable<IMeasurementUnitClass> UnitClasses { get; }

        IMeasurementUnit GetUnit(string code);

        IEnumerable<IMeasurementUnit> Units { get; }
    }
}
