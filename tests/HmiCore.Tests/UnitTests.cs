/*
 * Tests unit handling: the HART unit service from UnitServiceFactory, conversion through factor
 * and offset, culture-independent parsing, translated unit names in UnitTable, and loading units
 * from an environment information set. The parsing test sets de-DE and restores the saved culture
 * in finally.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;
using Components.Contract;
using HMI.Core.Infrastructure.Enumerations;
using MeasurementUnits;
using UnitHandling;
using Xunit;

namespace HmiCore.Tests
{
    public class UnitTests
    {
        [Fact]
        public void UnitServiceFactory_GivesHartUnitClassesAndUnitsByCodeAndName()
        {
            // Repeated calls must return the same instance. An unknown unit code gives null, and a
            // bus without units, here Profibus, gives no service at all.
            IUnitService service = UnitServiceFactory.GetUnitService(BusType.HART);

            Assert.Same(service, UnitServiceFactory.GetUnitService(BusType.HART));
            Assert.Equal("mm", service.GetUnit("49").Name);
            Assert.Equal("kPa", service.GetUnit("12").Name);
            Assert.Equal("ft³", service.GetUnit("112").Name);
            IMeasurementUnitClass length = service.GetUnitClass("Length");
            Assert.Contains(length.Units, u => u.Name == "ft" && u.Value == "44" && u.Factor == 0.3048);
            Assert.Null(service.GetUnit("9999"));
            Assert.Null(UnitServiceFactory.GetUnitService(BusType.Profibus));
        }

        [Fact]
        public void HartUnits_ConvertConductanceAndPowerThroughTheirBaseUnit()
        {
            IUnitService service = UnitServiceFactory.GetUnitService(BusType.HART);
            // Local helper that looks up both unit codes in the service and converts between them.
            double ConvertUnit(double value, string from, string to) => UnitConversion.ConvertActualValueInCustomUnit(value, service.GetUnit(from), service.GetUnit(to));

            // The comparisons use 9 decimal places because the results come from floating-point
            // factors. 2500 in unit 56 giving 0.0025 in unit 246 means the ratio of the two
            // factors is 1e-6.
            Assert.Equal(0.0025, ConvertUnit(2500, "56", "246"), 9);
            Assert.Equal(2.5, ConvertUnit(2500, "247", "246"), 9);
            Assert.Equal(2.5, ConvertUnit(2500, "243", "127"), 9);
            Assert.Equal(1.5, ConvertUnit(1500, "127", "244"), 9);
        }

        [Fact]
        public void UnitConversion_ConvertsWithFactorAndOffset_AndParsesEitherSeparator()
        {
            // 2 with a first factor of 1000 and a second of 1 becomes 2000. 10 with a first offset
            // of -273.15 becomes 283.15.
            Assert.Equal(2000, UnitConversion.ConvertActualValueInCustomUnit(2, 1000, 0, 1, 0));
            Assert.Equal(283.15, UnitConversion.ConvertActualValueInCustomUnit(10, 1, -273.15, 1, 0), 6);
            // The test expects 0 for value 5 when both factor and offset are 0.
            Assert.Equal(0, UnitConversion.CalculateValueInCustomUnit(5, 0, 0));
            var mm = new MeasurementUnit("mm", "49", 0.001, 0);
            // 2500 at factor 0.001 is converted to the unit with factor 0.01: 2500 × 0.001 / 0.01
            // = 250.
            Assert.Equal(250, mm.ConvertValue(2500, new MeasurementUnit("cm", "48", 0.01, 0)), 9);

            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            try
            {
                // Under de-DE, both the comma and the dot are read as the decimal separator, and
                // unparseable text gives 0.
                Assert.Equal(1.5, UnitConversion.StringToDouble("1,5"));
                Assert.Equal(1.5, UnitConversion.StringToDouble("1.5"));
                Assert.Equal(0, UnitConversion.StringToDouble("abc"));
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
        }

        [Fact]
        public void UnitTable_GivesTranslatedUnitByValue_AndPlaceholderForUnknown()
        {
            // Unit names act as text ids. The UnitHandling.ToBeDefined text is the placeholder for
            // values with no unit.
            var texts = TranslationTests.Table("eng", "<eng><_LANGUAGE><ID>Unit_m</ID><Name>metre</Name></_LANGUAGE><_LANGUAGE><ID>UnitHandling.ToBeDefined</ID><Name>tbd</Name></_LANGUAGE></eng>");
            var units = new[] { new MeasurementUnit("Unit_m", "45", 1, 0) };

            var table = new UnitTable(units, texts);

            Assert.Equal("metre", table.GetMeasurementUnit("45").Text);
            Assert.Equal("tbd", table.GetMeasurementUnit("99").Text);
            // Without a text table, asking for an unknown value throws InvalidOperationException
            // instead of returning the placeholder.
            Assert.Throws<InvalidOperationException>(() => new UnitTable(new[] { new MeasurementUnit("45", 1, 0) }, null).GetMeasurementUnit("99"));
        }

        [Fact]
        public void MeasurmentUnitHelper_LoadsUnitsFromInformationSet()
        {
            var environment = new FakeEnvironment();
            environment.InformationSets["Length"] = new Dictionary<string, IDictionary<string, string>>
            {
                ["0"] = new Dictionary<string, string> { ["Name"] = "mm", ["Value"] = "49", ["Factor"] = "0,001", ["Offset"] = "" },
                ["1"] = new Dictionary<string, string> { ["Name"] = "m", ["Value"] = "45", ["Factor"] = "1", ["Offset"] = "0.5" },
            };

            List<MeasurementUnit> units = MeasurmentUnitHelper.LoadUnits(environment, "Length");

            // Units come back in entry order. A set the environment does not hold gives an empty
            // list, because FakeEnvironment returns an empty set.
            Assert.Equal(new[] { "mm", "m" }, units.Select(u => u.Name));
            Assert.Equal(0.001, units[0].Factor);
            Assert.Equal(0, units[0].Offset);
            Assert.Equal(0.5, units[1].Offset);
            Assert.Empty(MeasurmentUnitHelper.LoadUnits(environment, "Mass"));
        }
    }
}
