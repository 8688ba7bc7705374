/*
 * Opens the add-in's WPF windows in response to calls from the host application. The constructor
 * sets up the shared developer globals and registers the file and message-box services, so it must
 * run before any other member reads Globals. Each public entry point builds a view model from its
 * string arguments, and an empty argument means nothing is opened. ShowView or ShowModalView then
 * turns the view model into a Caliburn.Micro window, parents it to the host through SetOwner and
 * shows it. Closing the window runs WindowOnClosed, which detaches it again. The Debug methods
 * fill the user and groups in ApplicationInfo only while those are still unset.
 */
using System;
using System.Windows;
using System.Windows.Forms.Integration;
using CynoDor.Developer;
using CynoDor.Project.Management.Shared;
using CynoDor.Project.Management.Shared.Types.Search;
using CynoDor.ProjectX.Manager.ViewModels;
using CynoDor.Project.ManagementData;
using CynoDor.ProjectX.Search.ViewModels;
using CynoDor.ProjectX.Services;
using ServiceManager = CynoDor.SharedUI.Services.ServiceManager;
using CynoDor.ProjectX.TableEdit.ViewModels;
using CynoDor.Shared;
using MapInfo.Types;
using System.Linq;
using CynoDor.Extensions;

namespace CynoDor.ProjectX
{
    public class EntryPoints : IDisposable
    {
        public EntryPoints(IMapInfoPro miPro, IMapBasicApplication mbApp)
        {
            // This must come first because Globals.InfoDev and everything below read what Init
            // stores.
            CynoDor.Developer.Globals.Init(miPro, mbApp);
            // View models look these services up through ServiceManager rather than creating the
            // dialogs themselves.
            ServiceManager.RegisterService<IOpenFileService>(new OpenFileService());
            ServiceManager.RegisterService<ISaveFileService>(new SaveFileService());
            ServiceManager.RegisterService<IMessageBoxService>(new MessageBoxService());
        }
      
        public void ShowTablebrowser(string tableName)
        {
            if (tableName.IsEmpty())
                return;
            // The table browser is modeless, so this call returns while the window stays open.
            var tableEditViewModel = new TableEditViewModel { TableName = tableName };
            ShowView(tableEditViewModel);
        }

        public void ShowSearch(string searchId)
        {
            try
            {
                if (searchId.IsEmpty())
                    return;

                // The id is parsed with new Guid, which throws on a malformed value; the catch
                // below shows that exception to the user instead of letting it reach the host.
                var searchBL = new SearchBL(Globals.AppInfo.ProjektManagementDataStore);
                var searchConfig = searchBL.GetSearchConfigFromSearch(new Guid(searchId));
                // If no configuration is stored for the search, or the view model rejects it, no
                // window opens and nothing is reported.
                if (searchConfig == null)
                    return;

                var searchViewModel = new SearchViewModel { SearchConfig = searchConfig };
                if (!searchViewModel.IsConfigValid)
                    return;


                // ExpandoObject implements IDictionary<string, object>, which is the type GetView
                // expects; Caliburn.Micro applies each key to the window property of the same
                // name.
                dynamic settings = new System.Dynamic.ExpandoObject();
                settings.Height = searchViewModel.ComputedHeight;
                settings.Width = searchViewModel.ComputedWidth;
                // Manual keeps the computed Height and Width instead of letting the window resize
                // itself to its content.
                settings.SizeToContent = System.Windows.SizeToContent.Manual;

                ShowView(searchViewModel, settings);
            }
            catch (Exception ex)
            {
                Globals.AppInfo.Message.Show(ex);
            }
        }
        /// <summary>
        /// Follows the same flow as ShowSearch, but looks the configuration up by table id.
        /// </summary>
        public static void ShowTableSearch(string tableId)
        {
            try
            {
                if (tableId.IsEmpty())
                    return;

                var searchBL = new SearchBL(Globals.AppInfo.ProjektManagementDataStore);
                var searchConfig = searchBL.GetSearchConfigFromTable(new Guid(tableId));
                if (searchConfig == null)
                    return;

                var searchViewModel = new SearchViewModel { SearchConfig = searchConfig };
                if (!searchViewModel.IsConfigValid)
                    return;

                dynamic settings = new System.Dynamic.ExpandoObject();
                settings.Height = searchViewModel.ComputedHeight;
                settings.Width = searchViewModel.ComputedWidth;
                settings.SizeToContent = System.Windows.SizeToContent.Manual;

                ShowView(searchViewModel, settings);
            }
            catch (Exception ex)
            {
                Globals.AppInfo.Message.Show(ex);
            }
        }
        public void ShowMacroManager(MacroTypeEnum type)
        {
            // Opens Full mode with no group; the window is modal, so this call blocks until it
            // closes.
            var managerViewModel = new ManagerViewModel(null, type, ManagerControlViewModel.ControlModeEnum.Full);
            ShowModalView(managerViewModel);
        }
        public void ModifyMacros(MacroTypeEnum type, string groupId)
        {
            // An empty id and an id that matches no loaded group both give a null group.
            var group = groupId.IsNotEmpty() ? Globals.AppInfo.Groups.FirstOrDefault(g => g.GroupID == new Guid(groupId)) : null;
            var managerViewModel = new ManagerViewModel(group, type, ManagerControlViewModel.ControlModeEnum.Light);
            ShowModalView(managerViewModel);
        }
        public void AddMacro(MacroTypeEnum type, string groupId)
        {
            var group = groupId.IsNotEmpty() ? Globals.AppInfo.Groups.FirstOrDefault(g => g.GroupID == new Guid(groupId)) : null;
            var managerViewModel = new AddMacroViewModel(type, group);
            ShowModalView(managerViewModel);
        }

        private static void ShowView(object viewmodel, dynamic settings = null)
        {
            // create window and show it
            var windowManager = new WindowManagerEx();
            var view = windowManager.GetView(viewmodel, false, null, settings);

            // set owner of this nonmodal window
            SetOwner(view);

            // show the view
            view.Show();
        }
        private static void ShowModalView(object viewmodel, dynamic settings = null)
        {
            // create window and show it
            var windowManager = new WindowManagerEx();
            // true marks the window as a dialog; ShowDialog below blocks until the window closes.
            var view = windowManager.GetView(viewmodel, true, null, settings);

            // set owner 
            SetOwner(view);

            // show the view
            view.ShowDialog();
        }

        /// <summary>
        /// The null-conditional skips ownership when the developer globals are not set, but the
        /// Closed handler and keyboard interop are still applied. Without keyboard interop, a
        /// modeless WPF window hosted by a Windows Forms message loop does not get keyboard input.
        /// </summary>
        private static void SetOwner(Window window)
        {
            // set owner 
            Globals.InfoDev?.SetWindowOwnerGis(window);

            // clean up on closing
            window.Closed += WindowOnClosed;

            // enable modeless key interop
            ElementHost.EnableModelessKeyboardInterop(window);
        }
        private static void SetOwner(string tag)
        {
            // set owner and clean up on closing
            foreach (var window in Application.Current.Windows)
            {
                if (((Window) window).Name != tag) continue;
                Globals.InfoDev?.SetWindowOwnerGis((Window) window);
                ((Window) window).Closed += WindowOnClosed;
            }
        }
        /// <summary>
        /// The handler runs once per window because it unsubscribes itself. Clearing Owner and
        /// DataContext drops the closed window's references to the host window and to the view
        /// model.
        /// </summary>
        private static void WindowOnClosed(object sender, EventArgs eventArgs)
        {
            if (!(sender is Window window))
                return;

            window.Owner = null;
            window.Closed -= WindowOnClosed;
            window.DataContext = null;
        }

        /// <summary>
        /// Dispose releases nothing itself; CleanUp forces a full garbage collection.
        /// </summary>
        public void Dispose()
        {
            CleanUp();
        }
        private void CleanUp()
        {
            GC.Collect();
        }

        /// <summary>
        /// Loads the named user only when no user is set yet; the data store object is disposed
        /// after this single query.
        /// </summary>
        public static void DebugInitUser(string userName)
        {
            if (Globals.AppInfo.User.IsNull())
            {
                // get User from DataBase
                using (var mgr = Globals.AppInfo.ProjektManagementDataStoreBL)
                {
                    Globals.AppInfo.User = mgr.GetUser(userName);
                }
            }
        }
        public static void DebugInitGroups()
        {
            // When Groups is null, the null-conditional makes this comparison false, so only an
            // existing empty list gets replaced.
            if (Globals.AppInfo.Groups?.Count == 0)
            {
                // Get Groups from DataBase
                var groups = new System.Collections.Generic.List<Group>();
                // Each of these fixed ids is fetched and added in list order, whatever GetGroup
                // returns for it.
                var debugGroupIds = new System.Collections.Generic.List<Guid>
                {
                    new Guid("7b9f518f-ee63-449f-a789-6f2456abb69e"),
                    new Guid("44e24671-efa5-46ce-8339-943bb2810ab3")
                };
                using (var mgr = Globals.AppInfo.ProjektManagementDataStoreBL)
                {
                    foreach (var id in debugGroupIds)
                    {
                        groups.Add(mgr.GetGroup(id));
                    }
                }
                // The list is swapped in as a whole only after every fetch has returned.
                Globals.AppInfo.Groups = groups;
            }
        }

        /// <summary>
        /// Gives synchronous access to Caliburn.Micro's asynchronous window creation.
        /// </summary>
        private class WindowManagerEx : Caliburn.Micro.WindowManager
        {
            public System.Windows.Window GetView(object rootModel, bool isDialog, object context, System.Collections.Generic.IDictionary<string, object> settings)
            {
                // Result blocks until the creation task finishes and rethrows any failure wrapped
                // in an AggregateException.
                return this.CreateWindowAsync(rootModel, isDialog, context, settings).Result;
            }
        }
    }
}
