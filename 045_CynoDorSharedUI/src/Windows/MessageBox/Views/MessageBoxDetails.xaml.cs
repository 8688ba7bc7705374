/*
 * Shows a details message box window that builds its view model from the constructor arguments and
 * closes when its button is clicked.
 */
using System.Collections.Generic;
using System.Windows;
using CynoDor.SharedUI.Windows.MessageBox.ViewModels;
using MahApps.Metro.Controls;
using CynoDor.SharedUI.Windows.TaskDialog;

namespace CynoDor.SharedUI.Windows.MessageBox.Views
{
    /// <summary>
    ///     Interaktionslogik für MessageBoxDetails.xaml
    /// </summary>
    public partial class MessageBoxDetails : MetroWindow
    {
        public MessageBoxDetails(string title, List<string> details, string description, string footer)
        {
            InitializeComponent();
            // Requests rounded window corners through the DWM corner preference.
            SafeNativeMethods.SetRoundedCorners(this, NativeMethods.DWM_WINDOW_CORNER_PREFERENCE.DWMWCP_ROUND);
            try
            {
                // Description must be set before Details, because a short Details list appends its
                // lines to Description and a later Description would overwrite them. If building
                // the view model fails, an error box is shown and the window has no data context.
                DataContext = new MessageBoxDetailsViewModel
                {
                    Title = title,
                    Description = description,
                    Details = details,
                    Footer = footer
                };
            }
            catch (System.Exception exception)
            {
                System.Windows.MessageBox.Show(exception.Message, "Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
            }
        }

        private void ButtonCloseClick(object sender, RoutedEventArgs e)
        {
            Close();
        }
    }
}
