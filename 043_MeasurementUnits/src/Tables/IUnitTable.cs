/*
 * Internal contract for a source that exposes a sequence of measurement unit classes.
 */
using System.Collections.Generic;
using Components.Contract;

namespace MeasurementUnits.Tables
{
    interface IUnitTable
    {
        IEnumerable<IMeasurementUnitClass> UnitClasses { get; }
    }
}
