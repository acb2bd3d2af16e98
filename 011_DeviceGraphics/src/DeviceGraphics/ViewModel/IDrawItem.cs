using System.Windows;

namespace DeviceGraphics.ViewModel
{
    /// <summary>
    /// An item of a device picture, drawn at Position.
    /// </summary>
    public interface IDrawItem
    {
        Point Position { get; set; }
    }
}
