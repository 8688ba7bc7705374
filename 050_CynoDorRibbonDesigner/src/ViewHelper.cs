/*
 * Gathers static helpers shared by the designer views, mostly for building preview controls from
 * ribbon model items and for selecting and deleting those items, plus small dialog, file,
 * validation and cursor tasks. CreateControl records any item it cannot build in Log and in the
 * error protocol, and it returns null instead of throwing. Selection always goes through the
 * item's UiGroupVI, both for direct selection and for the item chosen after a deletion.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Input;
using CynoDor.Gis.MapInfo64.Ribbon;
using static CynoDor.Gis.MapInfo64.Serializer.Control;
using CynoDor.RibbonDesigner.TextResources;
using CynoDor.Shared.Error;
using Type = CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum;

// ReSharper disable ConvertIfStatementToNullCoalescingExpression

namespace CynoDor.RibbonDesigner
{
    public static class ViewHelper
    {
        /// <summary>
        /// Holds one readable message for each item CreateControl could not build, naming the item
        /// and either its unsupported type or the failure.
        /// </summary>
        public static List<string> Log { get; } = new List<string>();
        /// <summary>
        /// Cache of readers keyed by file name, filled by GetResourceReader.
        /// </summary>
        private static readonly Dictionary<string, ResourceReader> ResourceReaderList = new Dictionary<string, ResourceReader>();

        /// <summary>
        /// Tests tabs first, then groups, then the generic child types. If a tab or group
        /// constructor throws, the error is logged and the later checks still run before null is
        /// returned.
        /// </summary>
        public static IMiRibbonChildControl CreateControl(MiUiBaseVI viewItem)
        {
            if (viewItem is MiRibbonTabVI tab)
            {
                try
                {
                    return new MiRibbonTab(tab);
                }
                catch (Exception ex)
                {
                    Log.Add($"Register {tab.Name.Highlight()} konnte wegen eines Fehlers nicht angelegt werden.");
                    Globals.GetInfo.Protocol.Write(ex);
                }
            }

            if (viewItem is MiRibbonGroupVi group)
            {
                try
                {
                    return new MiRibbonGroup(group);
                }
                catch (Exception ex)
                {
                    Log.Add($"Gruppe {group.Name.Highlight()} konnte wegen eines Fehlers nicht angelegt werden.");
                    Globals.GetInfo.Protocol.Write(ex);
                }
            }

            if (viewItem is MiUiChildVI uiChild)
            {
                try
                {
                    // Several types share one control class; for example, GalleryItem builds a button
                    // and ContextMenuItem builds a menu item. Each "as" cast gives null when the
                    // item is not of the expected class.
                    switch (uiChild.Type)
                    {
                        case Type.Button:
                        case Type.GalleryItem:
                            return new MiRibbonButton(uiChild as MiUiCommandVI);
                        case Type.DropDownButton:
                            return new MiRibbonDropDownButton(uiChild as MiRibbonImageContainerVi);
                        case Type.DropDownMenuGroup:
                            return new MiDropDownMenuGroup(uiChild as MiUiContainerVI);
                        case Type.RibbonMenuItem:
                        case Type.ContextMenuItem:
                            return new MiRibbonMenuItem(uiChild as MiUiCommandVI);
                        case Type.MenuItemSeparator:
                        case Type.ContextMenuSeparator:
                            return new MiMenuSeparator(uiChild as MiUiDummyVI);
                        case Type.GalleryControl:
                            return new MiRibbonGalleryControl(uiChild as MiRibbonImageContainerVi);
                        case Type.GalleryGroup:
                            return new MiRibbonGalleryGroup(uiChild as MiUiContainerVI);
                        case Type.RibbonButtonPanel:
                            return new MiRibbonButtonPanel(uiChild as MiUiContainerVI);
                        case Type.RibbonSeparator:
                            return new MiRibbonSeparator(uiChild as MiUiDummyVI);
                        case Type.SplitButton:
                            return new MiRibbonSplitButton(uiChild as MiRibbonImageContainerVi);
                        case Type.TextBlock:
                            return new MiTextBlock(uiChild as MiUiDummyVI);
                        case Type.ToolButton:
                            return new MiRibbonToolButton(uiChild as MiUiCommandVI);
                        case Type.StackPanel:
                            return new MiStackPanel(uiChild as MiUiContainerVI);
                        case Type.TextBox:
                            return new MiRibbonTextBox(uiChild as MiUiCommandVI);
                        case Type.CheckBox:
                            return new MiRibbonCheckBox(uiChild as MiUiCommandVI);
                        case Type.ComboBox:
                            return new MiRibbonComboBox(uiChild as MiUiContainerVI);
                    }
                    // Reached only when no case matched, meaning the type has no preview control;
                    // the method then returns null.
                    Log.Add($"Control {uiChild.Name.Highlight()} konnte nicht angelegt werden, da der Typ {uiChild.Type.ToString().Highlight()} nicht unterstützt wird.");
                }
                catch (Exception ex)
                {
                    Globals.GetInfo.Protocol.Write(ex);
                    Log.Add($"Control {uiChild.Name.Highlight()} konnte wegen eines Fehlers nicht angelegt werden");
                }
            }

            return null;
        }

        public static void SetSelectedVI(MiUiBaseVI vi)
        {
            vi.UiGroupVI.SetSelectedVI(vi);
        }

        /// <summary>
        /// The confirmation shows the item's type with its article and its highlighted header, or
        /// nothing when the header is empty; any answer but Yes leaves the model unchanged.
        /// </summary>
        public static void DeleteRibbonControl(MiUiChildVI viewItem)
        {
            if (viewItem == null)
                return;

            // ReSharper disable once ArrangeStaticMemberQualifier
            if (MessageBox.Show(string.Format(UiResource.QuestionDeleteItem,
                                              viewItem.TypeAsStringWithArticle,
                                              viewItem.Header.IsEmpty() ? string.Empty : viewItem.Header.Highlight()),
                                MIRibbonDesignerVM.MessageCaption,
                                MessageBoxButton.YesNo, MessageBoxImage.Question) != MessageBoxResult.Yes)
            {
                return;
            }

            // After removal, the next selection is the sibling that moved into the freed index,
            // else the previous sibling, else the parent. With children A, B and C, deleting C at
            // index 2 leaves two children, so index 2 is out of range and B at index 1 is
            // selected. Deleting an only child selects the parent.
            MiUiBaseVI newSelectedVi = null;
            var index = viewItem.Index;

            viewItem.UiParent.Children.Remove(viewItem);

            if (index < viewItem.UiParent.Children.Count)
            {
                newSelectedVi = viewItem.UiParent.Children[index];
            }

            if (newSelectedVi == null && index > 0)
            {
                newSelectedVi = viewItem.UiParent.Children[index - 1];
            }

            if (newSelectedVi == null)
            {
                newSelectedVi = viewItem.UiParent as MiUiBaseVI;
            }

            viewItem.UiGroupVI.SetSelectedVI(newSelectedVi);
        }

        /// <summary>
        /// Returns the dialog result; type is read from SelectedType whatever that result is.
        /// </summary>
        public static bool? ShowGetTypeDialog(List<Type> list, out Type type, Window owner)
        {
            var dialog = new GetTypeDialog(list) { Owner = owner };
            var result = dialog.ShowDialog();
            type = dialog.SelectedType;
            return result;
        }

        public static void ShowHelp()
        {
            // Process.Start opens the help address with the system's default handler.
            System.Diagnostics.Process.Start("http://www.vendor.example/help/RibbonDesigner/1.0");
        }

        /// <summary>
        /// A null argument falls back to the default file name, which is combined with the
        /// application path from Globals.
        /// </summary>
        public static string GetMapInfoXmlFilePath(string mapinforesource = "MapInfoResources.rdr")
        {
            return Path.Combine(Globals.GetInfo.AppPath, mapinforesource ?? "MapInfoResources.rdr");
        }

        /// <summary>
        /// Marking the event handled stops it from bubbling to parent elements; e may be null when
        /// the method is called directly.
        /// </summary>
        public static void MiRibbonControl_Edit(object sender, MouseButtonEventArgs e)
        {
            if (sender is IMiRibbonControl ctrl)
            {
                SetSelectedVI(ctrl.ViewItem);
            }
            if (e != null)
            {
                e.Handled = true;
            }
        }

        public static void MiRibbonControl_Delete(object sender, MouseButtonEventArgs e)
        {
            // Passes null when the sender is not an IMiRibbonControl or its item is not a child
            // item, and DeleteRibbonControl returns at once on null.
            DeleteRibbonControl((sender as IMiRibbonControl)?.ViewItem as MiUiChildVI);
        }

        /// <summary>
        /// A reader is created and cached only for files that pass ResourceReader.CheckFile. A
        /// failing file is not cached, so it is checked again on each call and null comes back each
        /// time. Keys use the default case-sensitive string comparer.
        /// </summary>
        public static ResourceReader GetResourceReader(string filename)
        {
            if (ResourceReaderList.ContainsKey(filename))
            {
                return ResourceReaderList[filename];
            }

            if (ResourceReader.CheckFile(filename))
            {
                var reader = new ResourceReader {FileName = filename};
                ResourceReaderList.Add(filename, reader);
                return ResourceReaderList[filename];
            }

            return null;
        }

        /// <summary>
        /// Throws errorMessageEmpty for an empty name. Otherwise the first character must be an
        /// ASCII letter or an underscore and the name must contain no space, or errorMessageInvalid
        /// is thrown, formatted with the name. For example, "_tab2" passes while "2tab" and "my
        /// tab" fail; the regex looks only at the first character, so "a-b" passes.
        /// </summary>
        public static void CheckName(string name, string errorMessageInvalid, string errorMessageEmpty)
        {
            if(name.IsEmpty())
                throw new Exception(errorMessageEmpty);

            var expression = new Regex("^[a-zA-Z_]");
            if(!expression.Match(name).Success)
                throw new Exception(string.Format(errorMessageInvalid, name));
            
            if(name.Contains(" "))
                throw new Exception(string.Format(errorMessageInvalid, name));
        }

        /// <summary>
        /// Sets the owner's cursor and an application-wide override; ResetCursor undoes both, and
        /// clearing the override lets elements show their own cursors again.
        /// </summary>
        public static void SetWaitCursor(Window owner)
        {
            if (owner != null)
                owner.Cursor = Cursors.Wait;
            Mouse.OverrideCursor = Cursors.Wait;
        }

        public static void ResetCursor(Window owner)
        {
            if (owner != null)
                owner.Cursor = Cursors.Arrow;
            Mouse.OverrideCursor = null;
        }
    }
}
