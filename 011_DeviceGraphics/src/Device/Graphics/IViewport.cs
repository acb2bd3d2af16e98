/*
 * Lets a picture view model ask its display to redraw after rebuilding its draw items.
 */
namespace Device.Graphics
{
    public interface IViewport
    {
        void Update();
    }
}
