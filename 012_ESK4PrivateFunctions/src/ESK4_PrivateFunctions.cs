using System;
using System.Globalization;
using System.Windows.Forms;
using JALDETO.Conversion;
using MIDETRA.DTM.PrivateFunctions;
using JALDETO.GUI;
using System.Diagnostics;

namespace ESK4_PrivateFunctions
{
    public class ESK4_PrivateFunctions
    {
        public static string DateConversion(IFunctionArgument[] a_args, IAppEnvironment a_env)
        {
            CultureInfo c = new CultureInfo("de-DE");
         
            string autDat;
            int newOrOld;

        
            // Any non-zero value means the input is in RFC1123 form and is turned into dd.MM.yyyy;
            // zero means the reverse, e.g. "21.10.2002" becomes "Mon, 21 Oct 2002 00:00:00 GMT".
            newOrOld = a_args[0].IntValue;
            if (newOrOld != 0)
            {
                try   // Daten liegen als String im alten Format vor "Wed, 21 Oct 2000 18:51:50 GMT"
                {
                    //Convert from RFC1123
                    DateTime dt = System.DateTime.ParseExact(a_args[1].Value, DateTimeFormatInfo.CurrentInfo.RFC1123Pattern, CultureInfo.InvariantCulture);
                    autDat = dt.ToString("dd.MM.yyyy");
                }
                catch (Exception)
                {
                    // On a parse failure the current local date is returned instead of an error,
                    // so callers never get an empty result from this method.
                    DateTime tmpdate = DateTime.Now;
                    autDat = tmpdate.ToString("dd.MM.yyyy"); 
                }
            }
            else   // Daten liegen als String im neuen Format vor "21.10.2002"
            {
                try // Parse "21.10.2002" -> "Mon, 21 Oct 2002 00:00:00 GMT"
                {
                    // The German culture is needed so that day comes before month; under an en-US
                    // culture "21.10.2002" would not parse.
                    DateTime dt = System.DateTime.Parse(a_args[1].Value, c);
                    // RFC1123Pattern is the same in every culture and is formatted with the
                    // invariant culture, so day and month names are always English. The time is
                    // not converted to UTC, so the GMT suffix is just text.
                    autDat = dt.ToString(DateTimeFormatInfo.CurrentInfo.RFC1123Pattern, CultureInfo.InvariantCulture);
                }
                catch (Exception)
                {
                    autDat = System.DateTime.Now.ToString(DateTimeFormatInfo.CurrentInfo.RFC1123Pattern, CultureInfo.InvariantCulture);
                }
            }
            return autDat;
        }

        public static void WriteProtectionMsgBox(IFunctionArgument[] a_args, IAppEnvironment a_env)
        {
            
        }

        /// <summary>
        /// Does the same as the zero branch of DateConversion but reads the date from a_args[0].
        /// </summary>
        public static string MyCreateRFC1123Date(IFunctionArgument[] a_args, IAppEnvironment a_env)
        {
            try
            {
                CultureInfo c = new CultureInfo("de-DE");
                DateTime dt = System.DateTime.Parse(a_args[0].Value, c);
                return dt.ToString(DateTimeFormatInfo.CurrentInfo.RFC1123Pattern, CultureInfo.InvariantCulture);
            }
            catch (Exception)
            {
                // Falls back to the current local time, written in RFC1123 form, when parsing
                // fails.
                return System.DateTime.Now.ToString(DateTimeFormatInfo.CurrentInfo.RFC1123Pattern, CultureInfo.InvariantCulture);
            }
        }
            
        /// <summary>
        /// Returns true only when the user picks Yes; closing the dialog counts as No.
        /// </summary>
        public static bool MyOwnDialog(IFunctionArgument[] a_args, IAppEnvironment a_env)
        {
            if (a_env.ShowMessage(a_args[0].Value, a_args[1].Value, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) == DialogResult.Yes)
            {
                return true;
            }
            else
            {
                return false;
            }
        }
        public static bool MyYesNoDlg(IFunctionArgument[] a_args, IAppEnvironment a_env)
        {
            if (a_env.ShowMessage(a_args[0].Value, a_args[1].Value, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) == DialogResult.Yes)
            {
                return true;
            }
            else
            {
                return false;
            }
        }
        public static bool MyOwnMessageBox(IFunctionArgument[] a_args, IAppEnvironment a_env)
        {
            // Only an OK button is offered, so this comparison with Yes is never true and the
            // method returns false whatever the user does.
            if (a_env.ShowMessage(a_args[0].Value, a_args[1].Value, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) == DialogResult.Yes)
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        public static bool ShowLFCParameters(IFunctionArgument[] a_args, IAppEnvironment a_env)
        {
            // Values other than 0 and 1 leave the flags of a_args[1] and a_args[2] as they are.
            if (a_args[0].IntValue == 1)  //LFC-Parameters sind ausgewählt
            {
                for (int i = 1; i <= 2; i++)
                {
                    if ((a_args[i].TreeItemFlags & TTreeItemFlags.eAdvancedHintFlag) == 0)
                    {
                        // Flags are set with |= and cleared by subtracting the bit value, so each change
                        // is guarded by a test of that bit; without the guard a second call would
                        // carry into other flags.
                        a_args[i].TreeItemFlags |= TTreeItemFlags.eAdvancedHintFlag;
                    }
                }                
            }
            else if (a_args[0].IntValue == 0)  //LFC-Parameters sind NICHT ausgewählt
            {
                for (int i = 1; i <= 2; i++)
                {
                    if ((a_args[i].TreeItemFlags & TTreeItemFlags.eAdvancedHintFlag) != 0)
                    {
                        a_args[i].TreeItemFlags -= TTreeItemFlags.eAdvancedHintFlag;
                    }
                }                
            }
            return true;
        }

        /// <summary>
        /// Modul: LimitSwitchParameters
        /// AttributEnum Value = a_args[0];
        /// In Eeprom Value = a_args[4]	(existiert nur bei Display Meldung)  Temperatursensor
        /// Limit Switch 1 Value = a_args[1];	[62] [LIMIT_SWITCH_1_PHYS_PROPERTY_LIST][63] [LIMIT_SWITCH_2_PHYS_PROPERTY_LIST]
        /// Limit switch 2 Value = a_args[2];
        /// Limit switch 3 Value = a_args[3];
        /// 
        /// </summary>
        /// <param name="a_args"></param>
        /// <param name="a_env"></param>
        /// <returns></returns>
        public static bool LimitSwitchFunctionDependencies(IFunctionArgument[] a_args, IAppEnvironment a_env)
        {
            // A value of 3 hides limit switches 1 to 3 by setting both the advanced and hidden
            // hint bits. Otherwise they are shown again, but only when a_args[4] is not 3 as well;
            // if it is 3 the flags stay as they are.
            if (a_args[0].IntValue == 3)  // Temperatursensor wird verwendet
            {
                //Alle 3x3 Elemente der limit switch-Attribute ausblenden
                for (int i = 1; i <= 3; i++)
                {
                    if ((a_args[i].TreeItemFlags & TTreeItemFlags.eAdvancedHintFlag) == 0)
                    {
                        if ((a_args[i].TreeItemFlags & TTreeItemFlags.eAdvancedHintFlag) == 0)
                        {
                            a_args[i].TreeItemFlags |= TTreeItemFlags.eAdvancedHintFlag;
                        }
                        if ((a_args[i].TreeItemFlags & TTreeItemFlags.eHiddenHintFlag) == 0)
                        {
                            a_args[i].TreeItemFlags |= TTreeItemFlags.eHiddenHintFlag;
                        }
                    }
                }             
            }
            else if (a_args[4].IntValue != 3)//else if wenn eeprom wert nicht = 3 ist
            {
                //Alle 3x3 Elemente der limit switch-Attribute einblenden
                for (int i = 1; i <= 3; i++)
                {
                    if ((a_args[i].TreeItemFlags & TTreeItemFlags.eAdvancedHintFlag) != 0)
                    {
                        a_args[i].TreeItemFlags -= TTreeItemFlags.eAdvancedHintFlag;
                    }

                    if ((a_args[i].TreeItemFlags & TTreeItemFlags.eHiddenHintFlag) != 0)
                    {
                        a_args[i].TreeItemFlags -= TTreeItemFlags.eHiddenHintFlag;
                    }
                }              

            }
            return true;
        }

        /// <summary>
        /// Modul: SwitchCompressibilityOnOff
        /// Signal "Unkompensirt":  0=off 1=on
        /// Signal "Kompensierte Parameter": 0=off 1=on
        /// </summary>
        /// <param name="a_args"></param>
        /// <param name="a_env"></param>
        /// <returns></returns>
        public static bool SwitchCompressibilityOnOff(IFunctionArgument[] a_args, IAppEnvironment a_env)
        {
            // Uses non-short-circuit & on purpose or not, both sides are evaluated; the flag test
            // keeps -= from being applied twice, which would corrupt other bits of the flag
            // value.
            if (a_args[0].IntValue == 0 & ((a_args[1].TreeItemFlags & TTreeItemFlags.eAdvancedHintFlag) != 0))
            {
                //Tabelle ausblenden
                a_args[1].TreeItemFlags -= TTreeItemFlags.eAdvancedHintFlag;           
            }
            else if ((a_args[0].IntValue == 1) & ((a_args[1].TreeItemFlags & TTreeItemFlags.eAdvancedHintFlag) == 0))
            {
                //Tabelle einblenden
                a_args[1].TreeItemFlags |= TTreeItemFlags.eAdvancedHintFlag;
            }
            return true;
        }

		public static bool ShowVFUnitReference(IFunctionArgument[] a_args, IAppEnvironment a_env)
        {            
            // Hiding wins when either condition holds; showing needs exactly 1 and 0. Any other
            // combination leaves the flags unchanged.
            if (a_args[0].IntValue == 0 || a_args[1].IntValue == 1)
            {
                //Tabelle ausblenden
                if ((a_args[2].TreeItemFlags & TTreeItemFlags.eAdvancedHintFlag) != 0)
                {
                    a_args[2].TreeItemFlags -= TTreeItemFlags.eAdvancedHintFlag;
                }
                if ((a_args[3].TreeItemFlags & TTreeItemFlags.eAdvancedHintFlag) != 0)
                {
                    a_args[3].TreeItemFlags -= TTreeItemFlags.eAdvancedHintFlag;
                }
            }
            else if (a_args[0].IntValue == 1 && a_args[1].IntValue == 0)
            {
                //Home-CAL aktive Referenz ist aktiv Flow und Temp unter Vergleichsbedingungen. 
                //Einblenden:
                if ((a_args[2].TreeItemFlags & TTreeItemFlags.eAdvancedHintFlag) == 0)
                {
                    a_args[2].TreeItemFlags |= TTreeItemFlags.eAdvancedHintFlag;
                }
                if ((a_args[3].TreeItemFlags & TTreeItemFlags.eAdvancedHintFlag) == 0)
                {
                    a_args[3].TreeItemFlags |= TTreeItemFlags.eAdvancedHintFlag;
                }
            }
            return true;
        }
        

        /// <summary>
        /// Modul: VerifyDevice
        /// </summary>
        /// <param name="a_args"></param>
        /// <param name="a_env"></param>
        /// <returns></returns>
        public static bool VerifyDevice(IFunctionArgument[] a_args, IAppEnvironment a_env)
        {
            // The device counts as verified only when the current value equals its default; on
            // mismatch an error box in the environment's language is shown, titled with the
            // argument name, and false is returned.
            if (a_args[0].DefaultValue == a_args[0].Value) //wenns funzt
            {
                return true;
            }
            else	//wenns nicht funzt
            {
                JALDETO.GUI.CJaldetoPrivateGUITranslator translator = new JALDETO.GUI.CJaldetoPrivateGUITranslator(a_env, "PrFunc_ha45d601", false);
                translator.RunTranslation(a_env.Language);
                a_env.ShowMessage(translator.GetEntry("msg_IdentificationFailed"),a_args[0].Name , MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
                return false;
            }
        }

        /// <summary>
        /// Kopiert den Wert des letzten Arguments in alle Argumente.
        /// Diese function wird in der ESK4.hz_functions xml im Modul USBTestDisplayValues benutzt. 
        /// </summary>
        /// <param name="a_args"></param>
        /// <param name="a_env"></param>
        /// <returns></returns>
        public static bool CopyValues(IFunctionArgument[] a_args, IAppEnvironment a_env)
        {
            for (int i = 0; i <= a_args.Length - 1; i++)
            {
                // The source is the last argument, so it is copied onto itself as well; the loop
                // never changes the value being read.
                a_args[i].IntValue = a_args[a_args.Length-1].IntValue;
            }
            return true;
        }

        /// <summary>
        /// Diese function wird in der Phys_Config.hz_functions xml und Mixturelist.hz_funtions xml benutzt.
        /// 1. im array a_args item 0: Anzahl der Items der Tabelle, item 1.. n: items der tabelle 
        /// 2. im array a_args item n+1: auswahlelement der entspr. Maßeinheit
        /// 3. im array a_args item n+2..: Items der entspr. Masseinheit
        /// </summary>
        /// <param name="a_args"></param>
        /// <param name="a_env"></param>
        /// <returns></returns>
        public static bool CopyValuesAndDoUnitConversion(IFunctionArgument[] a_args, IAppEnvironment a_env)
        {
            int itemIndex;
            int index;
            IFunctionArgument[] uploadedUnits;
            int numberOfTableEntrys = a_args[0].IntValue;

            for (index = 1; index <= numberOfTableEntrys; index++)
            {
                // The source value sits right after the table, at index n+1, so a_args[0].IntValue
                // must match how many entries the caller passed; with a count of 0 nothing is
                // copied and every argument from index 2 on counts as a unit item.
                a_args[index].IntValue = a_args[numberOfTableEntrys + 1].IntValue;
            }

            // Length is the total args minus the count slot (index 0), the table entries (1..n)
            // and the source value (n+1); e.g. Length 10 with n = 3 leaves 10 - 3 - 2 = 5 unit
            // items. A count larger than Length - 2 makes this negative and throws.
            uploadedUnits = new IFunctionArgument[a_args.Length - numberOfTableEntrys - 2]; //-2 da berechnung bei 0 anfaengt und weil der entspr. itemtyp nicht mit uebergeben wird
            itemIndex = 0;
            // Unit items start at n+2 and run to the end, keeping their order, so the converter
            // sees them in the same order the caller listed them.
            for (int i = numberOfTableEntrys + 2; i < a_args.Length; i++)
            {
                uploadedUnits[itemIndex] = a_args[i];
                itemIndex++;
            }

            CUnitConversion.DoUnitConversion(uploadedUnits, a_env);

            return true;
        }
     
        public static bool CopyValuesAndDoUnitConversionAfterUpload(IFunctionArgument[] a_args, IAppEnvironment a_env)
        {
            int itemIndex;
            int index;
            IFunctionArgument[] uploadedUnits;
            int numberOfTableEntrys = a_args[0].IntValue;

            for (index = 1; index <= numberOfTableEntrys; index++)
            {
                a_args[index].IntValue = a_args[numberOfTableEntrys + 1].IntValue;
            }

            // Same layout and count rule as CopyValuesAndDoUnitConversion; only the conversion
            // call after this differs.
            uploadedUnits = new IFunctionArgument[a_args.Length - numberOfTableEntrys - 2]; //-2 da berechnung bei 0 anfaengt und weil der entspr. itemtyp nicht mit uebergeben wird
            itemIndex = 0;
            for (int i = numberOfTableEntrys + 2; i < a_args.Length; i++)
            {
                uploadedUnits[itemIndex] = a_args[i];
                itemIndex++;
            }

            // Runs after the table values are copied, so the conversion always sees the updated
            // entries.
            CUnitConversion.DoUnitConversionAfterUpload(uploadedUnits, a_env);

            return true;
        }

        public ESK4_PrivateFunctions()
        {
        }
        

    }
}
