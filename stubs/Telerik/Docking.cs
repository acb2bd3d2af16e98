// Stand-in for Telerik UI for WPF's docking (RadDocking, RadPane, layout serialization), built on a plain WPF panel:
// the members that 031's DockingGroupViewModel calls. The layout is an XML list of the panes' serialization tags.
using System;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Xml.Linq;

namespace Telerik.Windows.Controls
{
    /// <summary>
    /// A panel of panes. SaveLayout writes each pane's serialization tag and hidden state; LoadLayout puts the panes
    /// back in the saved order, creating those that are missing, and raises ElementLoaded for each.
    /// </summary>
    public class RadDocking : DockPanel
    {
        public static readonly DependencyProperty SerializationTagProperty = DependencyProperty.RegisterAttached(
            "SerializationTag", typeof(string), typeof(RadDocking));

        public event EventHandler<LayoutSerializationEventArgs> ElementLoaded;

        public static void SetSerializationTag(DependencyObject element, string value)
        {
            element.SetValue(SerializationTagProperty, value);
        }

        public void SaveLayout(Stream destination)
        {
            var layout = new XElement("RadDocking", this.ChildrenOfType<RadPane>().Select(pane => new XElement("RadPane",
                new XAttribute("SerializationTag", pane.GetValue(SerializationTagProperty) ?? string.Empty),
                new XAttribute("IsHidden", pane.IsHidden))));
            new XDocument(layout).Save(destination);
        }

        public void LoadLayout(Stream source)
        {
            foreach (XElement element in XDocument.Load(source).Root.Elements("RadPane"))
            {
                string tag = (string)element.Attribute("SerializationTag");
                RadPane pane = this.ChildrenOfType<RadPane>().FirstOrDefault(p => (string)p.GetValue(SerializationTagProperty) == tag);
                if (pane == null)
                {
                    pane = new RadPane();
                    SetSerializationTag(pane, tag);
                }
                pane.RemoveFromParent();
                Children.Add(pane);
                pane.IsHidden = (bool)element.Attribute("IsHidden");
                ElementLoaded?.Invoke(this, new LayoutSerializationEventArgs(pane, tag));
            }
        }
    }

    /// <summary>A titled pane; a hidden pane is collapsed. The stand-in has no floating windows or active-pane look.</summary>
    public class RadPane : HeaderedContentControl
    {
        public bool IsHidden
        {
            get { return Visibility != Visibility.Visible; }
            set { Visibility = value ? Visibility.Collapsed : Visibility.Visible; }
        }

        public bool CanFloat { get; set; }

        public bool IsActive { get; set; }

        public DataTemplate TitleTemplate { get; set; }

        public void RemoveFromParent()
        {
            (Parent as Panel)?.Children.Remove(this);
        }
    }

    public class LayoutSerializationEventArgs : EventArgs
    {
        public LayoutSerializationEventArgs(DependencyObject affectedElement, string affectedElementSerializationTag)
        {
            AffectedElement = affectedElement;
            AffectedElementSerializationTag = affectedElementSerializationTag;
        }

        public DependencyObject AffectedElement { get; }

        public string AffectedElementSerializationTag { get; }
    }
}
