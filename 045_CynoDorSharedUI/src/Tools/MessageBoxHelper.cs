/*
 * Shows modal dialogs for the application and turns what the user clicked into a MessageBoxResult
 * or CommandResult. Most methods fill a TaskDialogOptions, call TaskDialog.Show and translate the
 * returned button index back to an enum value. The overloads without a checkbox or command links
 * all go through ShowMessageBox, which supplies fixed German button labels. The checkbox overloads
 * copy the checkbox's final state back through a ref parameter. ShowMessageDetails and
 * ShowMessageTwoButtons instead open dedicated WPF windows, choose an owner for them and wait
 * until they close.
 */
using CynoDor.Extensions;
using CynoDor.SharedUI.Extensions;
using CynoDor.SharedUI.Windows.MessageBox.Views;
using CynoDor.SharedUI.Windows.TaskDialog;
using System;
using System.Collections.Generic;
using System.Windows;

namespace CynoDor.SharedUI.Tools
{
    public class MessageBoxHelper
    {
        /// <summary>
        /// Used for a missing title. ShowMessageBox, the checkbox MessageBoxYesNo and
        /// MessageBoxCommandLink replace only null. ShowMessageDetails and ShowMessageTwoButtons
        /// also replace an empty string. The checkbox MessageBoxOk passes its title on unchanged.
        /// </summary>
        const string DefaultTitle = "CynoDor";

        /// <summary>
        /// reports the result of a command button click
        /// </summary>
        public enum CommandResult
        {
            /// <summary>
            /// None (0) means no command was reported. In MessageBoxCommandLink, Cmd1 to Cmd3 are 1
            /// to 3, one above the zero-based command button index.
            /// </summary>
            None = 0,
            Cmd1,
            Cmd2,
            Cmd3,
        }

        /// <summary>
        /// like MsgBox but with checkbox and getting the result
        /// </summary>
        public static MessageBoxResult MessageBoxOk(string msg, string checkboxtext, ref bool checkboxresult, string title = null, IntPtr ownerHwnd = default, Window owner = null)
        {
            // Only title, content, checkbox and owner are set here: no icon, no buttons and no
            // default title.
            TaskDialogResult res = TaskDialog.Show(new TaskDialogOptions() { Title = title, Content = msg, VerificationByDefault = checkboxresult, VerificationText = checkboxtext, Owner = owner, OwnerHwnd = ownerHwnd});
            // Convert.ToBoolean turns a null VerificationChecked into false, so the caller's flag
            // is overwritten in every case.
            checkboxresult = Convert.ToBoolean(res.VerificationChecked);
            // Returned as TaskDialog reports it, without the custom-button index mapping the other
            // methods use.
            return res.Result;
        }

        /// <summary>
        /// Same as MessageBoxInfo but with a selectable icon; the clicked result is discarded.
        /// </summary>
        public static void MessageBoxOk(string msg,
                                          string title = null,
                                          TaskDialogIcon icon = TaskDialogIcon.Information,
                                          IntPtr ownerHwnd = default(IntPtr), Window owner = null)
        {

            ShowMessageBox(msg, title, TaskDialogButtons.OK, icon, ownerHwnd, owner);
        }

        public static MessageBoxResult MessageBoxYesNo(string msg,
                                             string title = null,
                                             TaskDialogIcon icon = TaskDialogIcon.Question,
                                              IntPtr ownerHwnd = default(IntPtr),Window owner=null)
        {
            return ShowMessageBox(msg, title, TaskDialogButtons.YesNo, icon, ownerHwnd, owner);
        }
        /// <summary>
        /// Shows the buttons Ok and Abbrechen through ShowMessageBox; the first gives OK, the
        /// second Cancel.
        /// </summary>
        public static MessageBoxResult MessageBoxOkCancel(string msg,
                                                string title = null,
                                                TaskDialogIcon icon = TaskDialogIcon.Question,
                                                 IntPtr ownerHwnd = default(IntPtr), Window owner = null)
        {
            return ShowMessageBox(msg, title, TaskDialogButtons.OKCancel, icon, ownerHwnd, owner);
        }

        /// <summary>
        /// Built directly rather than through ShowMessageBox so a checkbox can be shown. The box
        /// starts in the caller's checkboxresult state.
        /// </summary>
        public static MessageBoxResult MessageBoxYesNo(string msg,
                                                        ref bool checkboxresult,
                                                        string title = null,
                                                        TaskDialogIcon icon = TaskDialogIcon.Question,
                                                        string checkbxtext = "Diese Meldung nicht mehr anzeigen",
                                                        IntPtr ownerHwnd = default(IntPtr), Window owner = null)
        {
            TaskDialogResult res = TaskDialog.Show(new TaskDialogOptions()
            {
                Title = title ?? DefaultTitle,
                Content = msg,
                VerificationByDefault = checkboxresult,
                VerificationText = checkbxtext,

                CustomButtons = new string[]
                {
                        "Ja",//0
                        "Nein",//1
                },

                MainIcon = icon,
                Owner = owner,
                OwnerHwnd=ownerHwnd,
                EmulationMode = true,
            });
            // A null VerificationChecked is written back as false.
            checkboxresult = res.VerificationChecked ?? false;
            
            // Only the first custom button (index 0) gives Yes; any other reported value,
            // including the second button, gives No.
            if (res.CustomButtonResult == 0)
            {
                return MessageBoxResult.Yes;
            }
            else
            {
                return MessageBoxResult.No;
            }
        }

        /// <summary>
        /// MessageBox with three clickable command texts
        /// </summary>
        public static CommandResult MessageBoxCommandLink(string msg,
                                                string cmd1,
                                                ref string cmd2,
                                                ref string cmd3,
                                                string title = null,
                                                TaskDialogIcon icon = TaskDialogIcon.Question,
                                                IntPtr ownerHwnd = default(IntPtr), Window owner = null)
        {
            // The three texts become command buttons in the order cmd1, cmd2, cmd3.
            TaskDialogResult res = TaskDialog.Show(new TaskDialogOptions()
            {
                Title = title ?? DefaultTitle,
                Content = msg,
                CommandButtons = new string[]
                {
                        cmd1, //1
                        cmd2, //2
                        cmd3, //3
                },

                MainIcon = icon,
                Owner = owner,
                OwnerHwnd=ownerHwnd,
                EmulationMode = true,
            });
            // Shifts the zero-based index up by one: index 0 gives Cmd1 and index 2 gives Cmd3. A
            // null result or a null index falls through ?? to 0, which is None.
            return (CommandResult)(res?.CommandButtonResult + 1 ?? 0);

        }

        /// <summary>
        /// Info, Warning and Error differ only in icon; each shows the single Ok button from
        /// ShowMessageBox's default case.
        /// </summary>
        public static MessageBoxResult MessageBoxInfo(string msg, string title = null, IntPtr ownerHwnd = default(IntPtr), Window owner = null)
        {
            return ShowMessageBox(msg, title, TaskDialogButtons.OK, TaskDialogIcon.Information, ownerHwnd, owner);
        }

        public static MessageBoxResult MessageBoxWarning(string msg, string title = null, IntPtr ownerHwnd = default(IntPtr), Window owner = null)
        {
            return ShowMessageBox(msg, title, TaskDialogButtons.OK, TaskDialogIcon.Warning, ownerHwnd, owner);
        }

        public static MessageBoxResult MessageBoxError(string msg, string title = null, IntPtr ownerHwnd = default(IntPtr), Window owner = null)
        {
            return ShowMessageBox(msg, title, TaskDialogButtons.OK, TaskDialogIcon.Error, ownerHwnd, owner);
        }

        /// <summary>
        /// Picks German labels for the requested button set, shows them as custom buttons, and maps
        /// the clicked zero-based index back to a MessageBoxResult. Unlike the checkbox and
        /// command-link methods, it does not set EmulationMode.
        /// </summary>
        public static MessageBoxResult ShowMessageBox(string msg,
                                                       string title,
                                                       TaskDialogButtons button = TaskDialogButtons.OK,
                                                       TaskDialogIcon icon = TaskDialogIcon.Error,
                                                       IntPtr ownerHwnd = default(IntPtr),
                                                       Window owner = null)
        {

            string[] customButtons;

            // Kept when the clicked index matches no case below; for example, an OK dialog
            // reporting anything other than 0 returns Cancel.
            var msgBoxResult = MessageBoxResult.Cancel;

            switch (button)
            {
                // Close gets its own label, but after the dialog it is mapped by the default
                // branch further down.
                case TaskDialogButtons.Close:
                    customButtons = new string[]
                    {
                        "Schließen",
                    };
                    break;

                case TaskDialogButtons.OKCancel:
                    customButtons = new string[]
                    {
                        "Ok",
                        "Abbrechen",
                    };
                    break;

                case TaskDialogButtons.YesNo:
                    customButtons = new string[]
                    {
                        "Ja",
                        "Nein",

                    };
                    break;

                case TaskDialogButtons.RetryCancel:
                    customButtons = new string[]
                    {
                        "Wiederholen",
                        "Abbrechen",
                    };
                    break;

                case TaskDialogButtons.YesNoCancel:
                    customButtons = new string[]
                    {
                        "Ja",
                        "Nein",
                        "Abbrechen",
                    };
                    break;

                // OK, None and every value without its own case get a single Ok button.
                default:
                    customButtons = new string[]
                    {
                        "Ok",
                    };
                    break;
            }


            // A null title falls back to DefaultTitle; an empty one is kept as it is.
            TaskDialogResult res = TaskDialog.Show(new TaskDialogOptions()
            {
                Title = title ?? DefaultTitle,
                Content = msg,

                CustomButtons = customButtons,

                MainIcon = icon,
                OwnerHwnd = ownerHwnd,
                Owner = owner
            });


            switch (button)
            {
                // None reports MessageBoxResult.None whatever was clicked.
                case TaskDialogButtons.None:
                    msgBoxResult = MessageBoxResult.None;
                    break;
                case TaskDialogButtons.OKCancel:
                case TaskDialogButtons.RetryCancel:
                case TaskDialogButtons.OK:
                    // The first button maps to OK and the second to Cancel, so RetryCancel reports
                    // Retry as OK.
                    switch (res.CustomButtonResult)
                    {
                        case 0:
                            msgBoxResult = MessageBoxResult.OK;
                            break;
                        case 1:
                            msgBoxResult = MessageBoxResult.Cancel;
                            break;
                    }
                    break;
                case TaskDialogButtons.YesNo:
                case TaskDialogButtons.YesNoCancel:
                    // Index 2 exists only for YesNoCancel; for YesNo, any index outside 0 and 1
                    // keeps the starting Cancel.
                    switch (res.CustomButtonResult)
                    {
                        case 0:
                            msgBoxResult = MessageBoxResult.Yes;
                            break;
                        case 1:
                            msgBoxResult = MessageBoxResult.No;
                            break;

                        case 2:
                            msgBoxResult = MessageBoxResult.Cancel;
                            break;
                    }
                    break;

                default:
                    // Reached for Close and any button set not named above: index 0 is OK and
                    // everything else is Cancel.
                    msgBoxResult = res.CustomButtonResult == 0 ? MessageBoxResult.OK : MessageBoxResult.Cancel;
                    break;
            }
            return msgBoxResult;
        }

        /// <summary>
        /// Opens a MessageBoxDetails window with the given texts and details list and waits for it
        /// to close; nothing is returned.
        /// </summary>
        public static void ShowMessageDetails(string title, string description, List<string> details, string footer, IntPtr ownerHwnd = default, Window owner = null)
        {
            // Unlike ShowMessageBox, this also replaces an empty title.
            if (string.IsNullOrEmpty(title))
            {
                title = DefaultTitle;
            }

            var msgboxdetails = new MessageBoxDetails(title, details, description, footer);

            // Any exception while assigning the owner is swallowed, so the dialog still opens,
            // possibly without an owner.
            try
            {
                // Owner precedence: a native handle first, then an explicit Window, then the
                // application's main window. If none of these applies, the window has no owner.
                if (ownerHwnd != IntPtr.Zero)
                {
                    msgboxdetails.SetWindowOwner(ownerHwnd);
                }
                else if (owner is Window)
                {
                    msgboxdetails.Owner = owner;
                }
                else if (Application.Current != null)
                {
                    msgboxdetails.Owner = Application.Current.MainWindow;
                }
            }
            catch (Exception) { }

            // ShowDialog is modal and returns only when the window closes.
            msgboxdetails.ShowDialog();
        }


        /// <summary>
        /// MessageBox with two buttons.
        /// It answers with the clicked button as a CommandResult.
        /// </summary>
        public static CommandResult ShowMessageTwoButtons(string title, string imgPath, string message, string button1Text, string button2Text, IntPtr ownerHwnd = default(IntPtr), Window owner = null)
        {
            if (string.IsNullOrEmpty(title))
            {
                title = DefaultTitle;
            }

            // The constructor takes the arguments in a different order: message and button texts
            // come before the image path.
            var msgboxtwobuttons = new MessageBoxTwoButtons(title, message, button1Text, button2Text, imgPath);

            try
            {
                // Same owner choice and swallowed failures as ShowMessageDetails.
                if (ownerHwnd != IntPtr.Zero)
                {
                    msgboxtwobuttons.SetWindowOwner(ownerHwnd);
                }
                else if (owner is Window)
                {
                    msgboxtwobuttons.Owner = owner;
                }
                else if (Application.Current != null)
                {
                    msgboxtwobuttons.Owner = Application.Current.MainWindow;
                }
            }
            catch (Exception) { };
            msgboxtwobuttons.ShowDialog();

            // Read after ShowDialog returns; ToCommandResult converts the window's own result to
            // CommandResult.
            return msgboxtwobuttons.MessageBoxTwoButtonsResult.ToCommandResult();
        }
    }
}
