using System;
using System.Windows;
using System.Windows.Media;

namespace HMI.UI.Utils
{
    /// <summary>
    /// Searches the element tree of a WPF view.
    /// </summary>
    public static class UIUtils
    {
        /// <summary>
        /// Returns the first descendant of type T, depth first, or null.
        /// </summary>
        public static T FindChild<T>(DependencyObject parent) where T : DependencyObject
        {
            for (int i = 0; parent != null && i < VisualTreeHelper.GetChildrenCount(parent); i++)
            {
                DependencyObject child = VisualTreeHelper.GetChild(parent, i);
                T found = child as T ?? FindChild<T>(child);
                if (found != null)
                {
                    return found;
                }
            }

            return null;
        }

        /// <summary>
        /// Returns the nearest ancestor of type T, or null.
        /// </summary>
        public static T FindAncestor<T>(DependencyObject child) where T : DependencyObject
        {
            return (T)FindVisualAncestor(GetParent(child), o => o is T);
        }

        /// <summary>
        /// Returns the element itself or its nearest ancestor that fulfils the predicate, or null.
        /// </summary>
        public static DependencyObject FindVisualAncestor(DependencyObject obj, Func<DependencyObject, bool> predicate)
        {
            while (obj != null && !predicate(obj))
            {
                obj = GetParent(obj);
            }

            return obj;
        }

        private static DependencyObject GetParent(DependencyObject obj)
        {
            if (obj == null)
            {
                return null;
            }

            return obj is Visual || obj is System.Windows.Media.Media3D.Visual3D ? VisualTreeHelper.GetParent(obj) : LogicalTreeHelper.GetParent(obj);
        }
    }
}
