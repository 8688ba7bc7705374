using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Linq;
using System.Windows;
using System.Windows.Interop;
using System.Windows.Media;
using CynoDor.SharedUI.Tools;
using static CynoDor.SharedUI.Windows.MessageBox.ViewModels.MessageBoxTwoButtonsViewModel;

namespace CynoDor.SharedUI.Extensions
{
    /// <summary>
    /// WPF helpers no other part holds (string and list checks come from CynoDor.Extensions).
    /// </summary>
    public static class Extensions
    {
        /// <summary>
        /// The first button gives Cmd1, the second Cmd2, a window closed without a choice None.
        /// </summary>
        public static MessageBoxHelper.CommandResult ToCommandResult(this TwoButtonsResult result)
        {
            switch (result)
            {
                case TwoButtonsResult.Command1:
                    return MessageBoxHelper.CommandResult.Cmd1;
                case TwoButtonsResult.Command2:
                    return MessageBoxHelper.CommandResult.Cmd2;
                default:
                    return MessageBoxHelper.CommandResult.None;
            }
        }

        /// <summary>
        /// Makes the native window (e.g. the MapInfo Pro main window) the owner of a WPF window.
        /// </summary>
        public static void SetWindowOwner(this Window window, IntPtr ownerHwnd)
        {
            new WindowInteropHelper(window).Owner = ownerHwnd;
        }

        /// <summary>
        /// The nearest element of type T above (or at) the element in the visual tree.
        /// </summary>
        public static T FindAnchestor<T>(this DependencyObject current) where T : DependencyObject
        {
            while (current != null && !(current is T))
            {
                current = current is Visual ? VisualTreeHelper.GetParent(current) : LogicalTreeHelper.GetParent(current);
            }
            return current as T;
        }

        public static void RemoveAll<T>(this ObservableCollection<T> items, Func<T, bool> predicate)
        {
            foreach (var item in items.Where(predicate).ToList())
            {
                items.Remove(item);
            }
        }

        /// <summary>
        /// Moves item to the place of target; target and the items between shift by one.
        /// </summary>
        public static void MoveBefore<T>(this ObservableCollection<T> items, T target, T item)
        {
            int oldIndex = items.IndexOf(item), newIndex = items.IndexOf(target);
            if (oldIndex < 0 || newIndex < 0 || oldIndex == newIndex) return;
            items.Move(oldIndex, oldIndex < newIndex ? newIndex - 1 : newIndex);
        }

        public static void MoveAfter<T>(this ObservableCollection<T> items, T target, T item)
        {
            int oldIndex = items.IndexOf(item), newIndex = items.IndexOf(target);
            if (oldIndex < 0 || newIndex < 0 || oldIndex == newIndex) return;
            items.Move(oldIndex, oldIndex < newIndex ? newIndex : newIndex + 1);
        }

        /// <summary>
        /// Inserts item before target, or at the end when target is not in the list.
        /// </summary>
        public static void InsertBefore<T>(this ObservableCollection<T> items, T target, T item)
        {
            var index = items.IndexOf(target);
            items.Insert(index < 0 ? items.Count : index, item);
        }

        public static void InsertAfter<T>(this ObservableCollection<T> items, T target, T item)
        {
            var index = items.IndexOf(target);
            items.Insert(index < 0 ? items.Count : index + 1, item);
        }
    }
}
