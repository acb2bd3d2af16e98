/*
 * Extends the Telerik numeric up-down so listeners can see, before an edit is applied, the full
 * text its inner TextBox would hold afterwards. Typed text, paste, cut and both delete keys are
 * intercepted. The new string is computed from the TextBox's current text and selection, then
 * raised as the tunnelling PreviewTextChanged event. The inner TextBox is found lazily on first
 * use. When none is found, no event is raised.
 */
using System;
using HMI.UI.Utils;
using Telerik.Windows.Controls;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using HMI.Controls.WPF.Controls;

namespace HMI.Controls.WPF.Controls
{
    public class HmiRadNumericControl : RadNumericUpDown
    {
        /// <summary>
        /// Cached template child, looked up through UIUtils.FindChild on first use.
        /// </summary>
        private TextBox textBox;

        public static readonly RoutedEvent PreviewTextChangedEvent = EventManager.RegisterRoutedEvent("PreviewTextChanged",
            RoutingStrategy.Tunnel,
            typeof(PreviewTextChangedEventHandler),
            typeof(HmiRadNumericControl));

        public HmiRadNumericControl()
        {
        }

        public event PreviewTextChangedEventHandler PreviewTextChanged
        {
            add { this.AddHandler(PreviewTextChangedEvent, value); }
            remove { this.RemoveHandler(PreviewTextChangedEvent, value); }
        }
        
        protected override void OnValueChanged(RadRangeBaseValueChangedEventArgs e)
        {
            // While the text reads "-0" and the value becomes 0, the base handler is skipped
            // entirely.
            if (this.ContentText == "-0" &&
                (e.NewValue.HasValue &&
                 e.NewValue.Value == 0.0))
            {
                return;
            }

            base.OnValueChanged(e);
            this.ChangeValue(0.0);

            // When the value is cleared, listeners receive the old value's text.
            if (!e.NewValue.HasValue)
            {
                if (e.OldValue.HasValue)
                {
                    this.textChange(e.OldValue.ToString());
                }
            }
        }

        protected override void OnInitialized(EventArgs e)
        {
            // Passing true registers for commands already marked handled, so editing commands
            // still reach PreviewExecutedEvent.
            this.AddHandler(CommandManager.PreviewExecutedEvent,
                            new ExecutedRoutedEventHandler(PreviewExecutedEvent),
                            true);

            base.OnInitialized(e);
        }

        protected override void OnPreviewTextInput(TextCompositionEventArgs e)
        {
            // Runs before the base class processes the input, so the proposed text reflects the
            // state before this keystroke.
            this.textInput(e, e.Text);

            base.OnPreviewTextInput(e);
        }

        private void PreviewExecutedEvent(Object sender, ExecutedRoutedEventArgs e)
        {
            if (this.textBox == null)
            {
                this.textBox = UIUtils.FindChild<TextBox>(this);
            }
            if (this.textBox == null)
            {
                return;
            }

            var selectionStart = textBox.SelectionStart;
            var selectionLength = textBox.SelectionLength;

            if (e.Command == ApplicationCommands.Cut || e.Command == ApplicationCommands.Delete)
            {
                if (selectionLength > 0)
                {
                    this.textDelete(e, selectionStart, selectionLength);
                }
            }
            else if (e.Command == ApplicationCommands.Paste)
            {
                var pastedText = Clipboard.GetDataObject()?.GetData(typeof(string)) as string;
                if (pastedText != null)
                {
                    this.textInput(e, pastedText);
                }
            }
            else if (e.Command == EditingCommands.Backspace)
            {
                // Backspace with no selection removes the character before the caret. With text
                // "123" and the caret at 2, index 1 goes and "13" is proposed. At position 0
                // nothing is raised.
                if (selectionLength > 0 || selectionStart > 0)
                {
                    if (selectionLength > 0)
                    {
                        this.textDelete(e, selectionStart, selectionLength);
                    }
                    else
                    {
                        this.textDelete(e, selectionStart - 1, 1);
                    }
                }
            }
            else if (e.Command == EditingCommands.Delete)
            {
                // Delete with no selection removes the character after the caret. At the end of
                // the text nothing is raised.
                if (selectionLength > 0 || selectionStart < this.textBox.Text.Length)
                {
                    if (selectionLength > 0)
                    {
                        this.textDelete(e, selectionStart, selectionLength);
                    }
                    else
                    {
                        this.textDelete(e, selectionStart, 1);
                    }
                }
            }
        }

        private void textInput(RoutedEventArgs e, string text)
        {
            if (this.textBox == null)
            {
                this.textBox = UIUtils.FindChild<TextBox>(this);
            }

            if (this.textBox == null)
            {
                return;
            }

            var selectionStart = textBox.SelectionStart;
            var selectionLength = textBox.SelectionLength;

            // A selection is replaced. Text "1234" with selection start 1 and length 2, typing
            // "9", proposes "194".
            if (selectionLength > 0)
            {
                this.textReplace(e, selectionStart, selectionLength, text);
            }
            else
            {
                this.textInsert(e, selectionStart, text);
            }
        }

        private void textInsert(RoutedEventArgs e, int startIndex, string text)
        {
            this.textChange(e, this.textBox.Text.Insert(startIndex, text));
        }

        private void textReplace(RoutedEventArgs e, int startIndex, int count, string text)
        {
            this.textChange(e, this.textBox.Text.Remove(startIndex, count).Insert(startIndex, text));
        }

        private void textChange(RoutedEventArgs e, string text)
        {
            // No event is raised when the edit would leave the text unchanged.
            if (this.textBox.Text == text)
            {
                return;
            }

            this.textChange(text);
        }

        private void textChange(string text)
        {
            this.OnPreviewTextChanged(new PreviewTextChangedEventArgs(PreviewTextChangedEvent, text));
        }

        private void textDelete(RoutedEventArgs e, int startIndex, int count)
        {
            this.textChange(e, this.textBox.Text.Remove(startIndex, count));
        }

        /// <summary>
        /// Raises the <see cref="PreviewTextChanged"/> event.
        /// </summary>
        /// <param name="e">The <see cref="PreviewTextChangedEventArgs"/> instance containing 
        /// the event data.</param>
        protected virtual void OnPreviewTextChanged(PreviewTextChangedEventArgs e)
        {
            base.RaiseEvent(e);
        }
    }
}
