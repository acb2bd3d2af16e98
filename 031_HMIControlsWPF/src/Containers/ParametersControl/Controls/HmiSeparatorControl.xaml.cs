/*
 * Parameter control subclass with no logic of its own; both constructors only forward their inputs
 * to the base constructor.
 */
using HMI.Core.Infrastructure.Interfaces;

namespace HMI.Controls.WPF.Containers.ParametersControl.Controls
{
    public class HmiSeparatorControl : HmiParameterControl
    {
        public HmiSeparatorControl(IArgument arg, ITextTable textTable)
        : base (arg,
                textTable)
        {
        }

        /// <summary>
        /// Only the label is passed, as a named argument.
        /// </summary>
        public HmiSeparatorControl(string label)
        : base (label:label)
        {
        }
    }
}
