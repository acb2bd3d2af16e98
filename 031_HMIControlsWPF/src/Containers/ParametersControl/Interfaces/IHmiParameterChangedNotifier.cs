/*
 * Single-callback contract: ValueChanged receives the IHmiParameterControl whose value changed.
 */
namespace HMI.Controls.WPF.Containers.ParametersControl.Interfaces
{
    public interface IHmiParameterChangedNotifier
    {
        void ValueChanged(IHmiParameterControl param);
    }
}
