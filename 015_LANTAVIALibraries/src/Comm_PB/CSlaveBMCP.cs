using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace LANTAVIA.DTM.Comm_PB.BMCP
{
    /// <summary>
    /// The parameter set of a PROFIBUS DP slave as the bus master is configured with it (BMCP), held as a
    /// hex string. Layout, all numbers big-endian:
    /// Slave_Para_Len(2) | Sl_Flag, Slave_Type, Max_Diag_Data_Len, Max_Alarm_Len, Max_Channel_Data_Len,
    /// Diag_Upd_Delay, Alarm_Mode, Add_Sl_Flag (1 each), C1_Timeout(2) |
    /// Prm_Data_Len(2), Prm_Data: Station_Status, WD_Fact_1, WD_Fact_2, Min_Tsdr (1 each), Ident_Number(2),
    /// Group_Ident, DPV1_Status_1..3 (1 each), User_Prm_Data |
    /// Ext_Prm_Data_Len(2), Ext_Prm_Data | Cfg_Data_Len(2), Cfg_Data | Add_Tab_Len(2), Add_Tab |
    /// Slave_User_Data_Len(2), Slave_User_Data.
    /// Each length counts the bytes that follow it in its block. Cfg_Data is the row of the hex codes of the
    /// modules in slot order (slot 1 first); a module type names one such code.
    /// </summary>
    public class CSlaveBMCP
    {
        private const int STD_LEN = 10;
        private const int PRM_FIXED_LEN = 10;

        private class ModuleType
        {
            public string ID;
            public byte[] Code;
            public string Description;
        }

        private readonly bool m_bSpaced;
        private readonly List<ModuleType> m_ModuleTypes = new List<ModuleType>();
        private readonly List<ModuleType> m_Slots = new List<ModuleType>();
        private byte[] m_Std = new byte[STD_LEN];
        private byte[] m_Prm = new byte[PRM_FIXED_LEN];
        private byte[] m_UserPrm = new byte[0];
        private byte[] m_ExtPrm = new byte[0];
        private byte[] m_AddTab = new byte[0];
        private byte[] m_SlaveUserData = new byte[0];

        /// <param name="abSpaced">True: GetBMCP separates the bytes by blanks.</param>
        public CSlaveBMCP(bool abSpaced)
        {
            m_bSpaced = abSpaced;
        }

        #region Module types and slots

        /// <summary>
        /// Registers a module type; False for an id that exists already or a code that is no hex string.
        /// </summary>
        public bool AddModuleType(string aID, string aHexCode, string aDescription)
        {
            byte[] lCode = ParseHex(aHexCode);
            if (ModuleTypeExists(aID) || lCode == null || lCode.Length == 0)
                return false;
            m_ModuleTypes.Add(new ModuleType { ID = aID, Code = lCode, Description = aDescription });
            return true;
        }

        public bool ModuleTypeExists(string aID)
        {
            return FindModuleType(aID) != null;
        }

        /// <summary>
        /// Puts a module type into a slot (1-based); the slot after the last one appends a module.
        /// </summary>
        public bool SetModuleTypeID(int anSlot, string aID)
        {
            ModuleType lType = FindModuleType(aID);
            if (lType == null || anSlot < 1 || anSlot > m_Slots.Count + 1)
                return false;
            if (anSlot > m_Slots.Count)
                m_Slots.Add(lType);
            else
                m_Slots[anSlot - 1] = lType;
            return true;
        }

        /// <summary>
        /// The module type id of a slot (1-based), or "" for a slot that holds no module.
        /// </summary>
        public string GetModuleTypeID(int anSlot)
        {
            return anSlot >= 1 && anSlot <= m_Slots.Count ? m_Slots[anSlot - 1].ID : string.Empty;
        }

        public string GetModuleDescription(int anSlot)
        {
            return anSlot >= 1 && anSlot <= m_Slots.Count ? m_Slots[anSlot - 1].Description : string.Empty;
        }

        public string GetModuleHexCode(int anSlot)
        {
            return anSlot >= 1 && anSlot <= m_Slots.Count ? ToHex(m_Slots[anSlot - 1].Code) : string.Empty;
        }

        public int GetModulesCount()
        {
            return m_Slots.Count;
        }

        private ModuleType FindModuleType(string aID)
        {
            return m_ModuleTypes.Find(t => string.Equals(t.ID, aID, StringComparison.OrdinalIgnoreCase));
        }

        #endregion

        #region BMCP string

        /// <summary>
        /// True if the string is a hex string whose blocks and lengths fit the BMCP layout.
        /// </summary>
        public static bool IsValidBMCP(string aBMCP)
        {
            return Split(ParseHex(aBMCP)) != null;
        }

        /// <summary>
        /// Takes over all fields and the modules of a BMCP string. False, and nothing changed, if the string is
        /// no valid BMCP or its Cfg_Data holds a code of no registered module type.
        /// </summary>
        public bool SetBMCP(string aBMCP)
        {
            byte[][] lBlocks = Split(ParseHex(aBMCP));
            if (lBlocks == null)
                return false;
            List<ModuleType> lSlots = ParseCfgData(lBlocks[3]);
            if (lSlots == null)
                return false;
            m_Std = lBlocks[0];
            m_Prm = Sub(lBlocks[1], 0, PRM_FIXED_LEN);
            m_UserPrm = Sub(lBlocks[1], PRM_FIXED_LEN, lBlocks[1].Length - PRM_FIXED_LEN);
            m_ExtPrm = lBlocks[2];
            m_AddTab = lBlocks[4];
            m_SlaveUserData = lBlocks[5];
            m_Slots.Clear();
            m_Slots.AddRange(lSlots);
            return true;
        }

        public string GetBMCP()
        {
            var lCfg = new List<byte>();
            foreach (ModuleType lType in m_Slots)
                lCfg.AddRange(lType.Code);
            var lBody = new List<byte>(m_Std);
            AddBlock(lBody, Concat(m_Prm, m_UserPrm));
            AddBlock(lBody, m_ExtPrm);
            AddBlock(lBody, lCfg.ToArray());
            AddBlock(lBody, m_AddTab);
            AddBlock(lBody, m_SlaveUserData);
            var lAll = new List<byte>();
            AddBlock(lAll, lBody.ToArray());
            return ToHex(lAll.ToArray());
        }

        /// <summary>
        /// Splits a BMCP into Std, Prm_Data, Ext_Prm_Data, Cfg_Data, Add_Tab and Slave_User_Data; Nothing if
        /// the lengths do not fit.
        /// </summary>
        private static byte[][] Split(byte[] aBytes)
        {
            if (aBytes == null || aBytes.Length < 2 || ReadLength(aBytes, 0) != aBytes.Length - 2)
                return null;
            var lBlocks = new byte[6][];
            int lPos = 2;
            if (aBytes.Length < lPos + STD_LEN)
                return null;
            lBlocks[0] = Sub(aBytes, lPos, STD_LEN);
            lPos += STD_LEN;
            for (int i = 1; i < 6; i++)
            {
                if (aBytes.Length < lPos + 2)
                    return null;
                int lLen = ReadLength(aBytes, lPos);
                lPos += 2;
                if (aBytes.Length < lPos + lLen)
                    return null;
                lBlocks[i] = Sub(aBytes, lPos, lLen);
                lPos += lLen;
            }
            if (lPos != aBytes.Length || lBlocks[1].Length < PRM_FIXED_LEN)
                return null;
            return lBlocks;
        }

        /// <summary>
        /// Reads the modules from Cfg_Data; at each place the longest registered code that fits is taken.
        /// </summary>
        private List<ModuleType> ParseCfgData(byte[] aCfg)
        {
            var lSlots = new List<ModuleType>();
            int lPos = 0;
            while (lPos < aCfg.Length)
            {
                ModuleType lFound = null;
                foreach (ModuleType lType in m_ModuleTypes)
                {
                    if ((lFound == null || lType.Code.Length > lFound.Code.Length) && StartsWith(aCfg, lPos, lType.Code))
                        lFound = lType;
                }
                if (lFound == null)
                    return null;
                lSlots.Add(lFound);
                lPos += lFound.Code.Length;
            }
            return lSlots;
        }

        #endregion

        #region Fields

        public string Std_Sl_Flag { get { return GetField(m_Std, 0, 1); } set { SetField(m_Std, 0, 1, value); } }
        public string Std_Slave_Type { get { return GetField(m_Std, 1, 1); } set { SetField(m_Std, 1, 1, value); } }
        public string Std_Max_Diag_Data_Len { get { return GetField(m_Std, 2, 1); } set { SetField(m_Std, 2, 1, value); } }
        public string Std_Max_Alarm_Len { get { return GetField(m_Std, 3, 1); } set { SetField(m_Std, 3, 1, value); } }
        public string Std_Max_Channel_Data_Len { get { return GetField(m_Std, 4, 1); } set { SetField(m_Std, 4, 1, value); } }
        public string Std_Diag_Update_Delay { get { return GetField(m_Std, 5, 1); } set { SetField(m_Std, 5, 1, value); } }
        public string Std_Alarm_Mode { get { return GetField(m_Std, 6, 1); } set { SetField(m_Std, 6, 1, value); } }
        public string Std_Add_Sl_Flag { get { return GetField(m_Std, 7, 1); } set { SetField(m_Std, 7, 1, value); } }
        public string Std_C1_Timeout { get { return GetField(m_Std, 8, 2); } set { SetField(m_Std, 8, 2, value); } }

        public string Prm_Station_Status { get { return GetField(m_Prm, 0, 1); } set { SetField(m_Prm, 0, 1, value); } }
        public string Prm_WD_Fact_1 { get { return GetField(m_Prm, 1, 1); } set { SetField(m_Prm, 1, 1, value); } }
        public string Prm_WD_Fact_2 { get { return GetField(m_Prm, 2, 1); } set { SetField(m_Prm, 2, 1, value); } }
        public string Prm_Min_Tsdr { get { return GetField(m_Prm, 3, 1); } set { SetField(m_Prm, 3, 1, value); } }
        public string Prm_Ident_Number { get { return GetField(m_Prm, 4, 2); } set { SetField(m_Prm, 4, 2, value); } }
        public string Prm_Group_Ident { get { return GetField(m_Prm, 6, 1); } set { SetField(m_Prm, 6, 1, value); } }
        public string Prm_DPV1_Status_1 { get { return GetField(m_Prm, 7, 1); } set { SetField(m_Prm, 7, 1, value); } }
        public string Prm_DPV1_Status_2 { get { return GetField(m_Prm, 8, 1); } set { SetField(m_Prm, 8, 1, value); } }
        public string Prm_DPV1_Status_3 { get { return GetField(m_Prm, 9, 1); } set { SetField(m_Prm, 9, 1, value); } }

        public string Prm_User_Prm_Data { get { return ToHex(m_UserPrm); } set { m_UserPrm = ParseHexOrThrow(value); } }
        public string Ext_Prm_Data { get { return ToHex(m_ExtPrm); } set { m_ExtPrm = ParseHexOrThrow(value); } }
        public string Add_Tab { get { return ToHex(m_AddTab); } set { m_AddTab = ParseHexOrThrow(value); } }
        public string Slave_User_Data { get { return ToHex(m_SlaveUserData); } set { m_SlaveUserData = ParseHexOrThrow(value); } }

        private string GetField(byte[] aBlock, int anPos, int anLen)
        {
            return ToHex(Sub(aBlock, anPos, anLen));
        }

        /// <summary>
        /// Writes a hex value right-aligned into a field, e.g. "0x5" into a 2-byte field gives 00 05.
        /// </summary>
        private static void SetField(byte[] aBlock, int anPos, int anLen, string aHexValue)
        {
            string lHex = aHexValue.Replace("0x", "").Replace("0X", "");
            byte[] lValue = ParseHexOrThrow(lHex.Length % 2 == 1 ? "0" + lHex : lHex);
            if (lValue.Length > anLen)
                throw new ArgumentException(string.Format("'{0}' does not fit into {1} byte(s).", aHexValue, anLen));
            Array.Clear(aBlock, anPos, anLen);
            Array.Copy(lValue, 0, aBlock, anPos + anLen - lValue.Length, lValue.Length);
        }

        #endregion

        #region Hex helpers

        /// <summary>
        /// Reads a hex string; "0x" prefixes, blanks and commas are skipped. Nothing if it is no hex string.
        /// </summary>
        private static byte[] ParseHex(string aHex)
        {
            if (aHex == null)
                return null;
            string lHex = aHex.Replace("0x", "").Replace("0X", "").Replace(" ", "").Replace(",", "");
            if (lHex.Length % 2 != 0)
                return null;
            var lBytes = new byte[lHex.Length / 2];
            for (int i = 0; i < lBytes.Length; i++)
            {
                if (!byte.TryParse(lHex.Substring(2 * i, 2), NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, out lBytes[i]))
                    return null;
            }
            return lBytes;
        }

        private static byte[] ParseHexOrThrow(string aHex)
        {
            byte[] lBytes = ParseHex(aHex);
            if (lBytes == null)
                throw new FormatException(string.Format("'{0}' is no hex string.", aHex));
            return lBytes;
        }

        private string ToHex(byte[] aBytes)
        {
            var lHex = new StringBuilder();
            foreach (byte b in aBytes)
            {
                if (m_bSpaced && lHex.Length > 0)
                    lHex.Append(' ');
                lHex.Append(b.ToString("X2"));
            }
            return lHex.ToString();
        }

        private static int ReadLength(byte[] aBytes, int anPos)
        {
            return (aBytes[anPos] << 8) | aBytes[anPos + 1];
        }

        private static void AddBlock(List<byte> aTarget, byte[] aBlock)
        {
            aTarget.Add((byte)(aBlock.Length >> 8));
            aTarget.Add((byte)aBlock.Length);
            aTarget.AddRange(aBlock);
        }

        private static byte[] Sub(byte[] aBytes, int anPos, int anLen)
        {
            var lResult = new byte[anLen];
            Array.Copy(aBytes, anPos, lResult, 0, anLen);
            return lResult;
        }

        private static byte[] Concat(byte[] a, byte[] b)
        {
            var lResult = new byte[a.Length + b.Length];
            a.CopyTo(lResult, 0);
            b.CopyTo(lResult, a.Length);
            return lResult;
        }

        private static bool StartsWith(byte[] aBytes, int anPos, byte[] aPrefix)
        {
            if (anPos + aPrefix.Length > aBytes.Length)
                return false;
            for (int i = 0; i < aPrefix.Length; i++)
            {
                if (aBytes[anPos + i] != aPrefix[i])
                    return false;
            }
            return true;
        }

        #endregion
    }
}
