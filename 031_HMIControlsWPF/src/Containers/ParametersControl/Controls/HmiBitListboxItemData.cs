namespace HMI.Controls.WPF.Containers.ParametersControl.Controls
{
    /// <summary>
    /// One bit of a bit-list parameter: its Value is the bit index, and checking or unchecking it is
    /// reported through CheckBoxChangedEvent.
    /// </summary>
    public class HmiBitListboxItemData : ListItemData
    {
        public delegate void CheckBoxChangedDelegate(HmiBitListboxItemData e);

        private bool isChecked;

        public HmiBitListboxItemData(string tag, string name, string value, bool isChecked)
            : base(tag, name, value)
        {
            this.isChecked = isChecked;
        }

        public event CheckBoxChangedDelegate CheckBoxChangedEvent;

        public bool IsChecked
        {
            get => isChecked;
            set
            {
                if (SetProperty(ref isChecked, value))
                {
                    CheckBoxChangedEvent?.Invoke(this);
                }
            }
        }
    }
}
