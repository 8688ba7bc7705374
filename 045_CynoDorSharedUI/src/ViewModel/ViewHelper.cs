/*
 * Mutable holder for a Window that view models and view-attachment code share.
 */
using System.Windows;

namespace CynoDor.SharedUI.ViewModel
{
    public class ViewHelper
    {
        public Window Window { get; set; }
    }
}
