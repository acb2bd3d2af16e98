/*
 * Wraps one context-menu entry for a parameter control as a bindable object. The constructor turns
 * the header into a display name, stores the optional icon and builds a MenuCommandHandler from
 * the callback and an optional key gesture. Command, HotKeyText and HotKey then read back through
 * that single handler.
 */
using HMI.UI.Utils;
using System;
using System.Windows.Input;

namespace HMI.Controls.WPF.Containers.ParametersControl
{
    public class ContextMenuAction : NotificationObject, Interfaces.IHmiParameterControlContextMenuItem
    {
        #region Variables
        private System.Drawing.Brush icon;
        private String name;
        private MenuCommandHandler commandHandler;
        #endregion

        #region ctor
        /// <summary>
        /// header must not be null, because Replace is called on it directly. Every '&amp;' is
        /// stripped, so "&amp;Copy" becomes the name "Copy".
        /// </summary>
        public ContextMenuAction(String header, System.Action<Object> cmd, System.Drawing.Brush icn = null, Key accelKey = Key.None)
        {
            this.Name = header.Replace("&", "");
            this.Icon = icn;
            // With the default Key.None no gesture is made and null is handed to the handler.
            KeyGesture gesture = null;
            if (accelKey != Key.None)
            {
                gesture = new KeyGesture(accelKey);
            }
            this.commandHandler = new MenuCommandHandler(cmd, gesture);
        }
        #endregion

        #region Attributes
        public System.Drawing.Brush Icon
        {
            get { return icon; }
            set
            {
                // PropertyChanged is raised only when the value actually changes.
                if (value != icon)
                {
                    icon = value;
                    RaisePropertyChanged("Icon");
                }
            }
        }

        public String Name
        {
            get { return name; }
            set
            {
                if (value != name)
                {
                    name = value;
                    RaisePropertyChanged("Name");
                }
            }
        }

        public String HotKeyText
        {
            get { return this.commandHandler.GestureText; }
        }

        public ICommand Command
        {
            get { return this.commandHandler; }
        }

        /// <summary>
        /// Returns Key.None when the action was built without an accelerator key, because the
        /// handler's Gesture is null in that case.
        /// </summary>
        public Key HotKey
        {
            get { return this.commandHandler.Gesture != null ? this.commandHandler.Gesture.Key : Key.None; }
        }
        #endregion
    }
}
