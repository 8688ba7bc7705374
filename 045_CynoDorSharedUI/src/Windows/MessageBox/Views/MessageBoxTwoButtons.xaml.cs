/*
 * Shows a two-button message box window that creates its view model from the given texts, closes
 * when the view model raises CloseForm, and exposes the chosen button as
 * MessageBoxTwoButtonsResult.
 */
using System.Windows;
using CynoDor.SharedUI.Windows.MessageBox.ViewModels;
using MahApps.Metro.Controls;
using CynoDor.SharedUI.Windows.TaskDialog;

namespace CynoDor.SharedUI.Windows.MessageBox.Views
{
    /// <summary>
    ///     Interaktionslogik für MessageBoxTwoButtons.xaml
    /// </summary>
    public partial class MessageBoxTwoButtons : MetroWindow
    {
        public MessageBoxTwoButtons(string title, string message, string button1Text, string button2Text, string imgPath = null)
        {
            InitializeComponent();
            SafeNativeMethods.SetRoundedCorners(this, NativeMethods.DWM_WINDOW_CORNER_PREFERENCE.DWMWCP_ROUND);
            ViewModel = new MessageBoxTwoButtonsViewModel
            {
                Title = title,
                Message = message,
                ImgPath = imgPath,
                Command1Text = button1Text,
                Command2Text = button2Text
            };
            // This subscription lets either command close the window; without it the window would
            // stay open after a button is pressed.
            ViewModel.CloseForm += FormClose;
            DataContext = ViewModel;
        }

        private MessageBoxTwoButtonsViewModel ViewModel { get; set; }

        private void FormClose()
        {
            try
            {
                Close();
            }
            catch (System.Exception)
            {
            }
        }

        /// <summary>
        /// Reads the result from the view model. It returns None when no command ran or when
        /// reading the result throws.
        /// </summary>
        public MessageBoxTwoButtonsViewModel.TwoButtonsResult MessageBoxTwoButtonsResult
        {
            get
            {
                try
                {
                    return ViewModel.MessageBoxTwoButtonsResult;
                }
                catch (System.Exception)
                {
                    return MessageBoxTwoButtonsViewModel.TwoButtonsResult.None;
                }
            }
        }
    }
}
