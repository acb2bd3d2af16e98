/*
 * Builds a fixed table of measurement unit classes, in which each unit carries a display Name, a
 * string Value, a Factor, an Offset and a NegativeValuesAllowed flag. HartUnitTable overrides
 * CreateUnitClasses from UnitTableBase and returns 21 MeasurementUnitClass objects. Each class is
 * named by the ToString of a UnitClassName member and filled through object and collection
 * initializers. No arithmetic runs here: Factor and Offset are stored, not applied, and the empty
 * constructor holds no state. In classes such as Pressure, Length and Mass, the factors are scaled
 * against Pa, m and kg, which have Factor 1 and Offset 0.
 */
namespace MeasurementUnits.Tables
{
    using System.Collections.Generic;
    using Components.Contract;


    /// <summary>
    /// The type is internal, so only code in its own assembly can name it. It declares no fields,
    /// and its whole content is the list built by CreateUnitClasses, which replaces the base
    /// class's version of that method.
    /// </summary>
    internal class HartUnitTable : UnitTableBase
    {
        /// <summary>
        /// The list is built eagerly rather than with yield return, so every class exists before
        /// the method returns. Each call allocates new MeasurementUnitClass and MeasurementUnit
        /// objects, so editing a unit or a list from one call leaves the result of any other call
        /// untouched. The method reads no instance state and takes no input, so every call yields
        /// the same names, values, factors and flags in the same order.
        /// </summary>
        protected override IEnumerable<IMeasurementUnitClass> CreateUnitClasses()
        {
            // The List keeps insertion order, so the returned sequence runs from EMF first to
            // Concentration last, exactly as the blocks below appear. Moving a block moves its
            // class in that sequence.
            List<IMeasurementUnitClass> result = new List<IMeasurementUnitClass>();

            // A single local is reused by every block, and its only job is to feed
            // classEnum.ToString() into the MeasurementUnitClass constructor. For an enum that
            // call yields the member name, so the class name string becomes EMF, Resistance and so
            // on, and renaming a UnitClassName member changes that string.
            UnitClassName classEnum;

            // EMF is the one class whose units set NegativeValuesAllowed to true. mV and V are the
            // only such entries, and every unit in the other 20 classes sets the flag to false.
            classEnum = UnitClassName.EMF;
            // The constructor receives the name first, and the object initializer assigns Units
            // only after the constructor has returned, so the constructor itself never sees these
            // units. The finished class is then appended to result in the same statement.
            result.Add(
                new MeasurementUnitClass(classEnum.ToString())
                {
                    Units = new List<IMeasurementUnit>()
                    {
                        new MeasurementUnit()
                        {
                            // V has Factor 1 and mV has 0.001, so 250 mV × 0.001 = 0.25 and 0.25 V
                            // × 1 = 0.25 land on the same number. Offset is 0.0 for both, which
                            // leaves the scaling purely multiplicative.
                            Name = "mV",
                            Value = "36",
                            Offset = 0.0,
                            Factor = 0.001,
                            NegativeValuesAllowed = true,
                        },
                        new MeasurementUnit()
                        {
                            Name = "V",
                            Value = "58",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = true,
                        },
                    },
                }
            );

            // Resistance holds Ω and kΩ, and both disallow negative values, as every class after
            // EMF does.
            classEnum = UnitClassName.Resistance;
            // Like every block, this Add appends one fully initialised class. Nothing in the
            // method checks result for a class that already has the same name, so distinct class
            // names depend on each block using a different UnitClassName member, which all 21
            // blocks do.
            result.Add(
                new MeasurementUnitClass(classEnum.ToString())
                {
                    Units = new List<IMeasurementUnit>()
                    {
                        new MeasurementUnit()
                        {
                            // Ω is the unit with Factor 1, so 4.7 kΩ × 1000 = 4700 matches 4700 Ω
                            // × 1. Names such as Ω hold non-ASCII characters, so a string
                            // comparison against them needs exactly the same characters.
                            Name = "Ω",
                            Value = "37",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "kΩ",
                            Value = "163",
                            Offset = 0.0,
                            Factor = 1000,
                            NegativeValuesAllowed = false,
                        },
                    },
                }
            );

            // Percent holds a single unit, so its Factor of 1 has nothing else in the class to
            // scale against.
            classEnum = UnitClassName.Percent;
            result.Add(
                new MeasurementUnitClass(classEnum.ToString())
                {
                    Units = new List<IMeasurementUnit>()
                    {
                        new MeasurementUnit()
                        {
                            // The Name and Value pair % and 57 also opens the Analytic class
                            // below. Each occurrence is a separate MeasurementUnit object, so one
                            // entry can be changed without touching the other.
                            Name = "%",
                            Value = "57",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                    },
                }
            );

            // Analytic mixes % with pH, and both have Factor 1 and Offset 0.0, so within this
            // class only Name and Value tell the two apart.
            classEnum = UnitClassName.Analytic;
            result.Add(
                new MeasurementUnitClass(classEnum.ToString())
                {
                    Units = new List<IMeasurementUnit>()
                    {
                        new MeasurementUnit()
                        {
                            // This entry repeats the Percent entry's Name and Value. Matching on
                            // either string alone therefore finds a unit in two classes, and the
                            // class name is needed to say which one.
                            Name = "%",
                            Value = "57",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "pH",
                            Value = "59",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                    },
                }
            );

            // AngularVelocity holds rpm only, with Factor 1 and no Offset.
            classEnum = UnitClassName.AngularVelocity;
            result.Add(
                new MeasurementUnitClass(classEnum.ToString())
                {
                    Units = new List<IMeasurementUnit>()
                    {
                        new MeasurementUnit()
                        {
                            Name = "rpm",
                            Value = "119",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                    },
                }
            );

            // Conductance lists µS, S and mS in that order, not by size. The list keeps the order
            // as written, so the first unit of this class is µS.
            classEnum = UnitClassName.Conductance;
            result.Add(
                new MeasurementUnitClass(classEnum.ToString())
                {
                    Units = new List<IMeasurementUnit>()
                    {
                        new MeasurementUnit()
                        {
                            // S has Factor 1, so 350 µS × 0.000001 = 0.00035 and 0.35 mS × 0.001 =
                            // 0.00035 come out equal. The three factors step by 1000 from µS to mS
                            // to S.
                            Name = "µS",
                            Value = "56",
                            Offset = 0.0,
                            Factor = 0.000001,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "S",
                            Value = "246",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "mS",
                            Value = "247",
                            Offset = 0.0,
                            Factor = 0.001,
                            NegativeValuesAllowed = false,
                        },
                    },
                }
            );

            // None of the four conductivity entries has Factor 1. S/cm has 100 and mS/m has 0.001,
            // so one step on their shared scale is 1/100 S/cm, which is 1 S/m. Values scaled with
            // these factors land in that unit even though it has no entry of its own.
            classEnum = UnitClassName.Conductivity;
            result.Add(
                new MeasurementUnitClass(classEnum.ToString())
                {
                    Units = new List<IMeasurementUnit>()
                    {
                        new MeasurementUnit()
                        {
                            // 1.5 mS/cm × 0.1 = 0.15 and 1500 µS/cm × 0.0001 = 0.15, so the two
                            // readings agree. The factors for mS/cm and µS/cm differ by 1000, just
                            // as the prefixes do.
                            Name = "mS/cm",
                            Value = "66",
                            Offset = 0.0,
                            Factor = 0.1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "µS/cm",
                            Value = "67",
                            Offset = 0.0,
                            Factor = 0.0001,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "S/cm",
                            Value = "248",
                            Offset = 0.0,
                            Factor = 100,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "mS/m",
                            Value = "249",
                            Offset = 0.0,
                            Factor = 0.001,
                            NegativeValuesAllowed = false,
                        },
                    },
                }
            );

            // Current holds mA and A, with A as the unit at Factor 1.
            classEnum = UnitClassName.Current;
            result.Add(
                new MeasurementUnitClass(classEnum.ToString())
                {
                    Units = new List<IMeasurementUnit>()
                    {
                        new MeasurementUnit()
                        {
                            // A 20 mA reading gives 20 × 0.001 = 0.02, the same as 0.02 A × 1.
                            Name = "mA",
                            Value = "39",
                            Offset = 0.0,
                            Factor = 0.001,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "A",
                            Value = "245",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                    },
                }
            );

            // Length uses m as the unit at Factor 1 and mixes metric and imperial entries in one
            // list.
            classEnum = UnitClassName.Length;
            result.Add(
                new MeasurementUnitClass(classEnum.ToString())
                {
                    Units = new List<IMeasurementUnit>()
                    {
                        new MeasurementUnit()
                        {
                            // The imperial factors are exact: ft is 0.3048, in is 0.0254 and yd is
                            // 0.9144. As a check, 12 in × 0.0254 = 0.3048, which is 1 ft, and 3 ft
                            // × 0.3048 = 0.9144, which is 1 yd.
                            Name = "m",
                            Value = "45",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "cm",
                            Value = "48",
                            Offset = 0.0,
                            Factor = 0.01,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "mm",
                            Value = "49",
                            Offset = 0.0,
                            Factor = 0.001,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "ft",
                            Value = "44",
                            Offset = 0.0,
                            Factor = 0.3048,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "in",
                            Value = "47",
                            Offset = 0.0,
                            Factor = 0.0254,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "yd",
                            Value = "242",
                            Offset = 0.0,
                            Factor = 0.9144,
                            NegativeValuesAllowed = false,
                        },
                    },
                }
            );

            // Mass uses kg as the unit at Factor 1, and g, lb and oz carry scale factors against
            // it.
            classEnum = UnitClassName.Mass;
            result.Add(
                new MeasurementUnitClass(classEnum.ToString())
                {
                    Units = new List<IMeasurementUnit>()
                    {
                        new MeasurementUnit()
                        {
                            // g is 0.001 and lb is 0.45359237. oz is the lb factor divided by 16:
                            // 0.45359237 / 16 = 0.028349523125, so 16 oz and 1 lb both come to
                            // 0.45359237.
                            Name = "g",
                            Value = "60",
                            Offset = 0.0,
                            Factor = 0.001,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "kg",
                            Value = "61",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "lb",
                            Value = "63",
                            Offset = 0.0,
                            Factor = 0.45359237,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "oz",
                            Value = "125",
                            Offset = 0.0,
                            Factor = 0.028349523125,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "t",
                            Value = "62",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "ton",
                            Value = "64",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "ton (UK)",
                            Value = "65",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                    },
                }
            );

            // MassFlow uses kg/s as the unit with Factor 1 and Offset 0.
            classEnum = UnitClassName.MassFlow;
            result.Add(
                new MeasurementUnitClass(classEnum.ToString())
                {
                    Units = new List<IMeasurementUnit>()
                    {
                        new MeasurementUnit()
                        {
                            // kg/min is 1/60 rounded to ten significant digits, 0.01666666667, so
                            // 60 kg/min × 0.01666666667 = 1.0000000002 rather than exactly 1.
                            // lb/min is 0.45359237 / 60 ≈ 0.007559872833 and lb/h is 0.45359237 /
                            // 3600 ≈ 0.0001259978806. Each lb rate is therefore the lb mass factor
                            // spread over the seconds in its time unit.
                            Name = "kg/s",
                            Value = "73",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "kg/min",
                            Value = "74",
                            Offset = 0.0,
                            Factor = 0.01666666667,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "lb/s",
                            Value = "80",
                            Offset = 0.0,
                            Factor = 0.45359237,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "lb/min",
                            Value = "81",
                            Offset = 0.0,
                            Factor = 0.007559872833,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "lb/h",
                            Value = "82",
                            Offset = 0.0,
                            Factor = 0.0001259978806,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "g/s",
                            Value = "70",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "g/min",
                            Value = "71",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "g/h",
                            Value = "72",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "kg/h",
                            Value = "75",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "kg/d",
                            Value = "76",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "t/min",
                            Value = "77",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "t/h",
                            Value = "78",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "t/d",
                            Value = "79",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "lb/d",
                            Value = "83",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "ton/min",
                            Value = "84",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "ton/h",
                            Value = "85",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "ton/d",
                            Value = "86",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "ton (UK)/h",
                            Value = "87",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "ton (UK)/d",
                            Value = "88",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                    },
                }
            );

            // MassPerVolume holds only kg/m³, with the same Name, Value and factor as the kg/m³
            // entry in Density further down. The two are distinct objects in distinct classes.
            classEnum = UnitClassName.MassPerVolume;
            result.Add(
                new MeasurementUnitClass(classEnum.ToString())
                {
                    Units = new List<IMeasurementUnit>()
                    {
                        new MeasurementUnit()
                        {
                            // Changing this entry does not change its copy in Density, so keeping
                            // the two in step means editing both.
                            Name = "kg/m³",
                            Value = "92",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                    },
                }
            );

            // Power uses W as the unit at Factor 1, with kW and MW each stepping up by 1000.
            classEnum = UnitClassName.Power;
            result.Add(
                new MeasurementUnitClass(classEnum.ToString())
                {
                    Units = new List<IMeasurementUnit>()
                    {
                        new MeasurementUnit()
                        {
                            // 2.5 MW × 1000000 = 2500000, the same as 2500 kW × 1000 or 2500000 W
                            // × 1.
                            Name = "W",
                            Value = "243",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "kW",
                            Value = "127",
                            Offset = 0.0,
                            Factor = 1000,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "MW",
                            Value = "244",
                            Offset = 0.0,
                            Factor = 1000000,
                            NegativeValuesAllowed = false,
                        },
                    },
                }
            );

            // Pressure uses Pa as the unit at Factor 1, and every other entry gives its size in
            // pascals.
            classEnum = UnitClassName.Pressure;
            result.Add(
                new MeasurementUnitClass(classEnum.ToString())
                {
                    Units = new List<IMeasurementUnit>()
                    {
                        new MeasurementUnit()
                        {
                            // 1 atm × 101325 = 101325, which equals 1.01325 bar × 100000, and mbar
                            // at 100 is bar divided by 1000. psi uses 6894.757293, so 10 psi ×
                            // 6894.757293 = 68947.57293, about 0.689 bar.
                            Name = "atm",
                            Value = "14",
                            Offset = 0.0,
                            Factor = 101325,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "bar",
                            Value = "7",
                            Offset = 0.0,
                            Factor = 100000,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "mbar",
                            Value = "8",
                            Offset = 0.0,
                            Factor = 100,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "Pa",
                            Value = "11",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "kPa",
                            Value = "12",
                            Offset = 0.0,
                            Factor = 1000,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "MPa",
                            Value = "237",
                            Offset = 0.0,
                            Factor = 1000000,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "psi",
                            Value = "6",
                            Offset = 0.0,
                            Factor = 6894.757293,
                            NegativeValuesAllowed = false,
                        },
                    },
                }
            );

            // Temperature is the only class with a nonzero Offset, so it is the only place where
            // the stored numbers describe more than a plain multiplication. K has Factor 1 and
            // Offset 0.0.
            classEnum = UnitClassName.Temperature;
            result.Add(
                new MeasurementUnitClass(classEnum.ToString())
                {
                    Units = new List<IMeasurementUnit>()
                    {
                        new MeasurementUnit()
                        {
                            // The numbers fit base = value × Factor − Offset with K as the base.
                            // 25 °C gives 25 × 1 − (−273.15) = 298.15, and 77 °F gives 77 ×
                            // 0.555555555555556 + 255.372222222222 ≈ 298.15. Going back, (298.15 +
                            // Offset) / Factor = (298.15 − 255.372222) / 0.555555555555556 ≈ 77.
                            // Subtracting the Offset before multiplying would not fit: (77 +
                            // 255.372222) × 0.555555555555556 ≈ 184.65. The °F Offset is 459.67 ×
                            // 5/9, and its Factor is 5/9 rounded to 15 significant digits.
                            Name = "°C",
                            Value = "32",
                            Offset = -273.15,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "°F",
                            Value = "33",
                            Offset = -255.372222222222,
                            Factor = 0.555555555555556,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "K",
                            Value = "35",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                    },
                }
            );

            // Velocity uses m/s as the unit at Factor 1.
            classEnum = UnitClassName.Velocity;
            result.Add(
                new MeasurementUnitClass(classEnum.ToString())
                {
                    Units = new List<IMeasurementUnit>()
                    {
                        new MeasurementUnit()
                        {
                            // m/h is 1/3600 stored as a double, so 3600 m/h ×
                            // 0.0002777777777777778 gives 1 m/s up to floating-point rounding.
                            Name = "m/s",
                            Value = "21",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "m/h",
                            Value = "120",
                            Offset = 0.0,
                            Factor = 0.0002777777777777778,
                            NegativeValuesAllowed = false,
                        },
                    },
                }
            );

            // Volume uses m³ as the unit at Factor 1, and the litre-based and imperial entries
            // give their size in cubic metres.
            classEnum = UnitClassName.Volume;
            result.Add(
                new MeasurementUnitClass(classEnum.ToString())
                {
                    Units = new List<IMeasurementUnit>()
                    {
                        new MeasurementUnit()
                        {
                            // L is 0.001, HL is 0.1, cl is 0.00001 and ml is 0.000001 m³. in³ is
                            // 0.0254³ = 0.000016387064, and ft³ is 0.3048³ = 0.028316846592,
                            // stored as 0.02831684659. gal is 231 in³: 231 × 0.000016387064 =
                            // 0.003785411784, the value in that entry.
                            Name = "m³",
                            Value = "43",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "L",
                            Value = "41",
                            Offset = 0.0,
                            Factor = 0.001,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "HL",
                            Value = "236",
                            Offset = 0.0,
                            Factor = 0.1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "in³",
                            Value = "113",
                            Offset = 0.0,
                            Factor = 0.000016387064,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "ft³",
                            Value = "112",
                            Offset = 0.0,
                            Factor = 0.02831684659,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "gal",
                            Value = "40",
                            Offset = 0.0,
                            Factor = 0.003785411784,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "cl",
                            Value = "240",
                            Offset = 0.0,
                            Factor = 0.00001,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "ml",
                            Value = "241",
                            Offset = 0.0,
                            Factor = 0.000001,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "yd³",
                            Value = "111",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "gal (UK)",
                            Value = "42",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "bbl",
                            Value = "46",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "bu",
                            Value = "110",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "bbl (US)",
                            Value = "124",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "Nm³",
                            Value = "166",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "Nl",
                            Value = "167",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "SCF",
                            Value = "168",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                    },
                }
            );

            // VolumeFlow holds the largest set of units in the table and uses m³/s as the unit at
            // Factor 1. Its ft³/s factor repeats the ft³ factor from Volume.
            classEnum = UnitClassName.VolumeFlow;
            result.Add(
                new MeasurementUnitClass(classEnum.ToString())
                {
                    Units = new List<IMeasurementUnit>()
                    {
                        new MeasurementUnit()
                        {
                            // m³/min is 1/60 and m³/h is 1/3600, each rounded to ten significant
                            // digits. ft³/min is 0.02831684659 / 60 ≈ 0.0004719474432 and gal/min
                            // is 0.003785411784 / 60 ≈ 0.0000630901964, so multiplying the gal/min
                            // factor by 60 gives back the gal volume factor.
                            Name = "m³/s",
                            Value = "28",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "m³/min",
                            Value = "131",
                            Offset = 0.0,
                            Factor = 0.01666666667,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "m³/h",
                            Value = "19",
                            Offset = 0.0,
                            Factor = 0.0002777777778,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "ft³/min",
                            Value = "15",
                            Offset = 0.0,
                            Factor = 0.0004719474432,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "ft³/s",
                            Value = "26",
                            Offset = 0.0,
                            Factor = 0.02831684659,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "gal/s",
                            Value = "22",
                            Offset = 0.0,
                            Factor = 0.00378541178,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "gal/min",
                            Value = "16",
                            Offset = 0.0,
                            Factor = 0.0000630901964,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "l/s",
                            Value = "24",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "l/min",
                            Value = "17",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "l/h",
                            Value = "138",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "m³/d",
                            Value = "29",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "ft³/h",
                            Value = "130",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "ft³/d",
                            Value = "27",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "gal/h",
                            Value = "136",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "gal/d",
                            Value = "235",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "gal (UK)/s",
                            Value = "137",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "gal(UK)/min",
                            Value = "18",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "gal (UK)/h",
                            Value = "30",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "gal (UK)/d",
                            Value = "31",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "bbl/s",
                            Value = "132",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "bbl/min",
                            Value = "133",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "bbl/h",
                            Value = "134",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "bbl/d",
                            Value = "135",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "Ml/d",
                            Value = "25",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "Mgal/d",
                            Value = "23",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "Nm³/h",
                            Value = "121",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "Nl/h",
                            Value = "122",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "SCF/min",
                            Value = "123",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                    },
                }
            );

            // Density lists 13 units, starting with g/cm³. Its kg/m³ entry repeats the
            // MassPerVolume entry with Name kg/m³ and Value 92.
            classEnum = UnitClassName.Density;
            result.Add(
                new MeasurementUnitClass(classEnum.ToString())
                {
                    Units = new List<IMeasurementUnit>()
                    {
                        new MeasurementUnit()
                        {
                            // Several Names in this class use ³, ° and μ, so matching them as
                            // strings needs exactly these characters. An ASCII spelling such as
                            // kg/m3 would not equal kg/m³.
                            Name = "g/cm³",
                            Value = "91",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "g/ml",
                            Value = "95",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "g/l",
                            Value = "97",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "kg/m³",
                            Value = "92",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "kg/l",
                            Value = "96",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "lb/in³",
                            Value = "98",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "lb/ft³",
                            Value = "94",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "lb/gal",
                            Value = "93",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "SG",
                            Value = "90",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "ton/yd³",
                            Value = "99",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "°Tw",
                            Value = "100",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "μg/l",
                            Value = "146",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "μg/m³",
                            Value = "147",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                    },
                }
            );

            // Frequency holds Hz only, with Factor 1 and Offset 0.0.
            classEnum = UnitClassName.Frequency;
            result.Add(
                new MeasurementUnitClass(classEnum.ToString())
                {
                    Units = new List<IMeasurementUnit>()
                    {
                        new MeasurementUnit()
                        {
                            Name = "Hz",
                            Value = "38",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                    },
                }
            );

            // Concentration is the last class appended, so it is the final element of the returned
            // list.
            classEnum = UnitClassName.Concentration;
            result.Add(
                new MeasurementUnitClass(classEnum.ToString())
                {
                    Units = new List<IMeasurementUnit>()
                    {
                        new MeasurementUnit()
                        {
                            // Names such as B° (light) and Degrees API contain spaces and
                            // parentheses and are kept verbatim. B° and B° (light) differ only by
                            // that suffix and by Value, 102 versus 103, and B° (light) comes first
                            // in the list.
                            Name = "°Bx",
                            Value = "101",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "B° (light)",
                            Value = "103",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "B°",
                            Value = "102",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "°P",
                            Value = "160",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                        new MeasurementUnit()
                        {
                            Name = "Degrees API",
                            Value = "104",
                            Offset = 0.0,
                            Factor = 1,
                            NegativeValuesAllowed = false,
                        },
                    },
                }
            );

            // The List is handed back as IEnumerable<IMeasurementUnitClass>, but the caller
            // receives the List object itself, so a cast back to List would allow changes. Such
            // changes reach only this call's result, because every call builds its own list.
            return result;
        }


        /// <summary>
        /// The public parameterless constructor sets nothing, and all table content comes from
        /// CreateUnitClasses. Any setup in UnitTableBase runs through the implicit base() call
        /// before this empty body.
        /// </summary>
        public HartUnitTable()
        {
        }
    }
}
