using System.IO;
using System.Linq;
using System.Windows.Controls;
using System.Windows.Media;
using System.Xml;

namespace HMI.Controls.WPF.Utils
{
    /// <summary>
    /// Gives a WPF view the background of the WinForms screens around it: the BackColor of the
    /// WinFormsStyles.xml style file in the application folder (e.g. &lt;BackColor value="246, 246, 246"/&gt;).
    /// Without the file or the entry the background stays as it is.
    /// </summary>
    public static class BackgroundColorExtension
    {
        private const string StyleFileName = "WinFormsStyles.xml";

        public static void SetBackgroundColor(this Control control, string appPath)
        {
            string file = Path.Combine(appPath ?? string.Empty, StyleFileName);
            if (!File.Exists(file))
            {
                return;
            }

            XmlDocument document = new XmlDocument();
            document.XmlResolver = null;
            document.Load(file);
            XmlNode backColor = document.DocumentElement.SelectSingleNode("BackColor");
            if (backColor != null)
            {
                byte[] rgb = backColor.Attributes["value"].Value.Split(',').Select(component => byte.Parse(component.Trim())).ToArray();
                control.Background = new SolidColorBrush(Color.FromRgb(rgb[0], rgb[1], rgb[2]));
            }
        }
    }
}
