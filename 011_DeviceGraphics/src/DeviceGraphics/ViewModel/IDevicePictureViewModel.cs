/*
 * Contract a device picture offers its view: two draw-item lists, a viewport to refresh, and an
 * untyped update entry point.
 */
using Device.Graphics;
using System.Collections.Generic;

namespace DeviceGraphics.ViewModel
{
    public interface IDevicePictureViewModel
    {
        IViewport ViewPort { get; set; }
        List<IDrawItem> Images { get; }
        List<IDrawItem> Lines { get; }
        void UpdatePicture(params object[] args);
    }
}
