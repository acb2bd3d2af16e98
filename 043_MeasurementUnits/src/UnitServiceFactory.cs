/*
 * Keeps one shared unit service per bus type, building it on first request under a lock so
 * concurrent callers get the same instance.
 */
using MeasurementUnits.Tables;
using HMI.Core.Infrastructure.Enumerations;
using System.Collections.Generic;

namespace MeasurementUnits
{
    public static class UnitServiceFactory
    {
        public static IUnitService GetUnitService(BusType busType)
        {
            lock (syncLock)
            {
                if (!unitServices.ContainsKey(busType))
                {
                    // The result is cached even when null, so unsupported bus types keep returning
                    // null.
                    unitServices.Add(busType, CreateUnitService(busType));
                }

                return unitServices[busType];
            }
        }

        private static IUnitService CreateUnitService(BusType busType)
        {
            IUnitService unitService = null;
            // Only HART has a table; other bus types leave the service null.
            switch(busType)
            {
                case BusType.HART:
                    unitService = new UnitService(new HartUnitTable());
                    break;
            }

            return unitService;
        }

        private static Dictionary<BusType, IUnitService> unitServices = new Dictionary<BusType, IUnitService>();

        private static object syncLock = new object();
    }
}
