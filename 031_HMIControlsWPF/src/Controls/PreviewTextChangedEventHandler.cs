/*
 * Declares the handler signature for events that carry PreviewTextChangedEventArgs.
 */
using System.Windows;
using System.Windows.Controls;

namespace HMI.Controls.WPF.Controls {
  public delegate void PreviewTextChangedEventHandler(object sender, PreviewTextChangedEventArgs e);
}
