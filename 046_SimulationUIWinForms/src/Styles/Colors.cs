using System;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Xml;

namespace Simulation.UI.WinForms.Styles
{
   /// <summary>
   /// Colors used by the UI.
   /// Colors can be overridden in the 'WinFormsStyles.xml' file.
   /// Colors can not be changed in runtime.
   /// </summary>
   public class Colors
   {
      /// <summary>
      /// The background color of the part of the UI above the group
      /// "General info".
      /// </summary>
      private Color backColor = Color.FromArgb(246, 246, 246);
      /// <summary>
      /// The background color of the left columns of the group
      /// "HW settings".
      /// </summary>
      private Color separatorColor = Color.FromArgb(240, 240, 240);
      /// <summary>
      /// Labels, text boxes and checkbox indent.
      /// </summary>
      private Color foreColor = Color.FromArgb(0, 0, 0);
      /// <summary>
      /// The background color of the "Cancel", "Apply" and "Finish"
      /// buttons.
      /// </summary>
      private Color identBackColor = Color.FromArgb(0, 93, 168);
      /// <summary>
      /// The font color of the "Cancel", "Apply" and "Finish" buttons.
      /// </summary>
      private Color identForeColor = Color.FromArgb(255, 255, 255);

      /// <summary>
      /// The config file name.
      /// </summary>
      private const string ConfigFileName = "WinFormsStyles.xml";

      /// <summary>
      /// Initializes a new instance of the <see cref="Colors"/>
      /// class.
      /// </summary>
      public Colors()
      {
         // The style file is looked up by a relative name, so it resolves against the process
         // working directory; without it the defaults above stay in force.
         if (File.Exists(ConfigFileName))
         {
            XmlDocument document = new XmlDocument();
            // With no resolver, DTDs and external entities named in the file are not fetched.
            document.XmlResolver = null;
            document.Load(ConfigFileName);
            XmlNode documentElement = document.DocumentElement;
            for (int i = 0; i < documentElement.ChildNodes.Count; ++i)
            {
               XmlNode node = documentElement.ChildNodes[i];

               // Element names must match a public property name exactly, including case, for
               // example <IdentBackColor value="0, 93, 168"/>. Unknown elements and non-element
               // nodes such as comments match nothing and are skipped.
               PropertyInfo prop = this.GetType().GetProperty(node.Name);

               if (prop != null)
               {
                  // SetValue reaches the internal setter. Any failure in reading a colour
                  // propagates out of the constructor, so one bad entry stops the object from
                  // being created.
                  prop.SetValue(this, GetColorFromElement(node), null);
               }
            }
         }
      }

      /// <summary>
      /// Gets the color from XML DOM element.
      /// </summary>
      /// <param name="node">The element with the color definition..
      /// </param>
      /// <returns>The obtained color.</returns>
      private Color GetColorFromElement(XmlNode node)
      {
         // The value attribute must hold at least three comma-separated components; any beyond the
         // third are ignored.
         string[] colorComponents = node.Attributes.GetNamedItem("value").InnerText.Split(new char[] { ',' });
         int R;
         int G;
         int B;

         // Components can mix decimal and hex, so "0x00, 93, 0xA8" gives (0, 93, 168).
         if (!ParseInt(colorComponents[0].Trim(), out R) ||
             !ParseInt(colorComponents[1].Trim(), out G) ||
             !ParseInt(colorComponents[2].Trim(), out B))
         {
            throw new ArgumentException(
                  "Invalid defined color value for " + node.Name + ".");
         }

         // Each component must lie in 0 to 255, otherwise FromArgb throws ArgumentException. The
         // alpha is always 255.
         return Color.FromArgb(R, G, B);
      }

      /// <summary>
      /// Parses an int from the given string.
      /// Supports both normal ints and hex int numbers.
      /// </summary>
      /// <param name="value">The value to be parsed to an int.</param>
      /// <param name="parsedValue">The parsed value.</param>
      /// <returns>True if the parsing was successful.</returns>
      private bool ParseInt(string value, out int parsedValue)
      {
         // Only a lowercase "0x" marks hex. Without it, "5D" is parsed as decimal and fails.
         // "0x5D" parses as 93.
         if (value.Contains("0x"))
         {
            return int.TryParse(value.Replace("0x", ""),
               System.Globalization.NumberStyles.HexNumber, null, out parsedValue);
         }
         // The string is parsed as decimal using the current culture.
         return int.TryParse(value, out parsedValue);
      }

      #region properties

      /// <summary>
      /// Gets the background color of the part of the UI above the group
      /// "General info".
      /// </summary>
      public Color BackColor
      {
         get
         {
            return this.backColor;
         }
         internal set
         {
            this.backColor = value;
         }
      }

      /// <summary>
      /// Gets the background color of the left columns of the group
      /// "HW settings".
      /// </summary>
      public Color SeparatorColor
      {
         get
         {
            return this.separatorColor;
         }
         internal set
         {
            this.separatorColor = value;
         }
      }

      /// <summary>
      /// Gets the forecolor of labels, text boxes and checkbox indent.
      /// </summary>
      public Color ForeColor
      {
         get
         {
            return this.foreColor;
         }
         internal set
         {
            this.foreColor = value;
         }
      }

      /// <summary>
      /// Gets the background color of the "Cancel", "Apply" and "Finish"
      /// buttons.
      /// </summary>
      public Color IdentBackColor
      {
         get
         {
            return this.identBackColor;
         }
         internal set
         {
            this.identBackColor = value;
         }
      }

      /// <summary>
      /// Gets the font color of the "Cancel", "Apply" and "Finish"
      /// buttons.
      /// </summary>
      public Color IdentForeColor
      {
         get
         {
            return this.identForeColor;
         }
         internal set
         {
            this.identForeColor = value;
         }
      }
      #endregion
   }
}
