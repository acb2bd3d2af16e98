/*
 * Builds a list of excluded telegrams from a DTSetup.xml file next to the assembly. The
 * constructor points the inherited file names at that file and its schema. ReadXml then walks the
 * children of the exclusionList element in the inherited doc, turning each one into a telegram
 * with an object number and sub number.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.IO;
using System.Windows.Forms;
using System.Reflection;

namespace xFC300_DownloadTool
{
    class XmlRdr : XmlFileIO
    {
        private List<Jaldeto.BGdcComs.AcyclicTelegram> exclusionList = new List<Jaldeto.BGdcComs.AcyclicTelegram>();

        public XmlRdr()
        {
            string path = Path.GetDirectoryName(Assembly.GetExecutingAssembly().CodeBase);
            const string docName = "DTSetup.xml";
            const string schemaName = "DTSetup.xsd";

            DocFileName = Path.Combine(path, docName);
            SchemaFileName = Path.Combine(path, schemaName);
        }

        public List<Jaldeto.BGdcComs.AcyclicTelegram> ExclusionList
        {
            get { return exclusionList; }
        }

        public override void ReadXml()
        {
            try
            {
                // Cleared first so that a repeated read replaces the earlier entries instead of
                // appending to them.
                exclusionList.Clear();

                foreach (XmlNode cn in doc.DocumentElement["exclusionList"].ChildNodes)
                {
                    // Non-element children, such as comments or whitespace, are skipped.
                    if (cn.NodeType == XmlNodeType.Element)
                    {
                        Jaldeto.BGdcComs.AcyclicTelegram t = new Jaldeto.BGdcComs.AcyclicTelegram();
                        // A missing attribute or an out-of-range value, such as no=70000 for a
                        // ushort, throws here and is rewrapped below.
                        t.ObjectNumber = ushort.Parse(cn.Attributes["no"].Value);
                        t.SubNumber = byte.Parse(cn.Attributes["subNo"].Value);

                        exclusionList.Add(t);
                    }
                }
            }
            catch (Exception ex)
            {
                // Only the message is carried over, prefixed with the file path so the caller can
                // see which file failed.
                throw new Exception("Error in " + DocFileName + ": " + ex.Message);
            }
        }
    }
}
