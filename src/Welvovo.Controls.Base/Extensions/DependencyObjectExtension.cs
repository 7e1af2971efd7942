/*
 * Finds a child element by name or by type. GetLogicalChildContained looks only at direct logical
 * children and casts the first match to T. FindChild walks the visual tree depth first and returns
 * the first element of type T whose name matches, or the first element of type T when no name is
 * given.
 */
using Welvovo.Controls.Base.Extensions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Welvovo.Controls.Base.Extensions
{
    public static class DependencyObjectExtension
    {

        /// <summary>
        /// A null name returns the first direct logical child. A found child that is not a T throws
        /// InvalidCastException, while no match returns null.
        /// </summary>
        public static T GetLogicalChildContained<T>(this DependencyObject obj, string name = null) where T : DependencyObject
        {
            if (name != null)
                return (T)GetLogicalChildByName(obj, name);
            else
                return (T)GetFirstLogicalChild(obj);
        }


        /// <summary>
        /// Only FrameworkElement children carry a Name, so other logical children, such as plain
        /// strings, are skipped.
        /// </summary>
        private static object GetLogicalChildByName(DependencyObject obj, string name)
        {
            foreach (var child in LogicalTreeHelper.GetChildren(obj))
            {
                if (child is FrameworkElement element)
                {
                    if (element.Name == name)
                    {
                        return child;
                    }
                }
            }

            return null;
        }

        private static object GetFirstLogicalChild(DependencyObject obj)
        {
            foreach (var child in LogicalTreeHelper.GetChildren(obj))
            {
                if (child is DependencyObject)
                {
                    return child as DependencyObject;
                }
            }

            return null;
        }

        public static T FindChild<T>(this DependencyObject parent, string childName) where T : DependencyObject
        {
            // Confirm parent is valid.   
            if (parent == null) return null;

            T foundChild = null;

            int childrenCount = VisualTreeHelper.GetChildrenCount(parent);
            for (int i = 0; i < childrenCount; i++)
            {
                var child = VisualTreeHelper.GetChild(parent, i);
                // If the child is not of the request child type child  
                T childType = child as T;
                // The search descends only through children that are not T. A T whose name does
                // not match is passed over without searching below it, so a named T nested inside
                // another T is not found.
                if (childType == null)
                {
                    // recursively drill down the tree  
                    foundChild = FindChild<T>(child, childName);

                    // If the child is found, break so we do not overwrite the found child.   
                    if (foundChild != null) break;
                }
                else if (!string.IsNullOrEmpty(childName))
                {
                    var frameworkElement = child as FrameworkElement;
                    // If the child's name is set for search  
                    if (frameworkElement != null && frameworkElement.Name == childName)
                    {
                        // if the child's name is of the request name  
                        foundChild = (T)child;
                        break;
                    }
                }
                else
                {
                    // child element found.  
                    foundChild = (T)child;
                    break;
                }
            }

            return foundChild;
        }



    }
}
