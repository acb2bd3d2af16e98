// Stand-in for the FDT 1.2 interop (Jigfdt.Fdt100): only the members that the project's code uses.
namespace Jigfdt.Fdt100
{
    /// <summary>The ActiveX user interface of a DTM, as the frame application sees it.</summary>
    public interface IDtmActiveXControl
    {
    }
}
