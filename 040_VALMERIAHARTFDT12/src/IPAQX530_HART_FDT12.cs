/*
 * Exposes two COM-visible classes: a GUI control built on an ActiveX interface base class, and a
 * main object built on a HART prototype base. Each class pairs fixed GUID and ProgId constants
 * with a dispatch interface whose GUID attribute reads those constants. The control's static
 * registration hooks pass its type to the runtime register services, tagged with the HART
 * protocol. The main object hands its base constructor the folder its assembly was loaded from.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using MIDETRA.DTM.FDT.Runtime;

using JALDETO.DtmMainPrototypes;
using DtmMainLib.GUI;

namespace VALMERIA.HART.FDT12
{
    [Guid(DtmGuiControl.InterfaceId)]
    public interface IDtmGuiControl
    {
        [DispId(1)]
        string AssemblyName { get; }
    }

    [ProgId(DtmGuiControl.ProgId), ComSourceInterfaces(typeof(DtmGuiEvents))]
    [Guid(ClassId)]
    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
    public class DtmGuiControl : CJaldetoActiveXInterface, IDtmGuiControl
    {
        public const string ClassId = "C531EB8F-9DC4-468D-8E0A-27B4A7025CB8";
        public const string InterfaceId = "BD74A687-289F-495B-8D02-87D416193943";
        public const string EventsId = "DF917BAF-45F3-4563-9515-D0CABAE4B542";
        public const string ProgId = "IPAQX530_HART_FDT12.DtmGuiControl";

        private System.ComponentModel.IContainer components = null;

        public DtmGuiControl()
            : base()
        {
            InitializeComponent();
        }

        public string AssemblyName
        {
            // Returns the executing assembly's full display name, meaning name, version, culture
            // and public key token, not a file path.
            get { return System.Reflection.Assembly.GetExecutingAssembly().ToString(); }
        }
        #region COM Registration
        [ComRegisterFunction]
        public static void RegisterFunction(Type t)
        {
            // COM registration calls this with the class type, so the type is recorded under the
            // HART communication protocol.
            CRTRegisterServices.Register(t, CRTRegisterServices.RTCommProtocolId.COP_HART);
        }

        [ComUnregisterFunction]
        public static void UnregisterFunction(Type t)
        {
            CRTRegisterServices.Unregister(t);
        }
        #endregion

        protected override void Dispose(bool disposing)
        {
            // Only an explicit Dispose call releases the container made in InitializeComponent;
            // the base still runs in every case.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        }
    }

    [Guid(DtmMain.InterfaceId)]
    public interface IDtmMain
    {
        [DispId(1)]
        void AboutDialog();
    }

    [ProgId(DtmMain.ProgId), ComSourceInterfaces(typeof(DtmMainEvents))]
    [Guid(ClassId)]
    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
    public class DtmMain : CDtmMainPrototypeHART, IDtmMain
    {
        public const string ClassId = "B7FCBE8E-3889-48C1-A43D-2FB751CA8B4D";
        public const string InterfaceId = "CC867988-C887-4116-9693-3DBE8CECD356";
        public const string EventsId = "ED4C4ADB-4EB8-435C-A046-A8FD13ECC6AE";
        public const string ProgId = "IPAQX530_HART_FDT12.DtmMain";

        /// <summary>
        /// The base constructor needs the path before this instance exists, so a static method
        /// computes it.
        /// </summary>
        public DtmMain() : base(GetInstallationPath())
        { }

        public override void AboutDialog()
        {
            // This reads the assembly of the runtime type, so a derived class in another assembly
            // reports its own version.
            System.Version version = System.Reflection.Assembly.GetAssembly(this.GetType()).GetName().Version;
            string strDTMVersion;
            if (version != null)
            {
                string strVersion = string.Format("{0}.{1}.{2}.{3}", version.Major, version.Minor, version.Build, version.Revision);
                strDTMVersion = "DTM Version:" + strVersion;
            }
            else
                strDTMVersion = "DTM Version: not yet accessible";
            MessageBox.Show(strDTMVersion, "Fabrikam DTM Version");
        }

        private static string GetInstallationPath()
        {
            // CodeBase is a file URI; LocalPath turns it into a local file path, and
            // GetDirectoryName strips the file name.
            var uri = new Uri(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Assembly.CodeBase);
            return Path.GetDirectoryName(uri.LocalPath);
        }
    }
}
