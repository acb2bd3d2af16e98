/*
 * Adds an AddRange to ObservableCollection that raises a single Reset notification instead of one
 * Add notification per item. While the suppress flag is set, the OnCollectionChanged override
 * drops events. The flag is cleared in a finally block so later changes notify normally.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Linq;

namespace HMI.Controls.WPF.Structures
{
    public class SmartObservableCollection<T> : ObservableCollection<T>
    {
        private bool suppressOnCollectionChanged;

        public void AddRange(IEnumerable<T> items)
        {
            if (items == null)
            {
                throw new ArgumentNullException(nameof(items));
            }

            // Empty input raises no event. The sequence is enumerated twice, once by Any and once
            // by the loop.
            if (items.Any())
            {
                try
                {
                    this.suppressOnCollectionChanged = true;
                    foreach (var item in items)
                    {
                        // Add still raises PropertyChanged for Count and the indexer through
                        // OnPropertyChanged, which is not suppressed.
                        this.Add(item);
                    }

                }
                finally
                {
                    this.suppressOnCollectionChanged = false;
                    // Runs even if an Add throws, so bound views resynchronise with the items
                    // added so far.
                    this.OnCollectionChanged(new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
                }
            }
        }

        protected override void OnCollectionChanged(NotifyCollectionChangedEventArgs e)
        {
            if (!this.suppressOnCollectionChanged)
            {
                base.OnCollectionChanged(e);
            }
        }
    }
}
