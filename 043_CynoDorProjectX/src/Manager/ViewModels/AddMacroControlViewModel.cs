/*
 * Backs the add-macro form. Save checks the entered name, has MacroBl create a macro of the fixed
 * type in the optional group, adds it to the manager ribbon and then calls Accept. An empty name
 * or a failed creation shows a message and returns without calling Accept.
 */
using CynoDor.Project.ManagementData;
using CynoDor.ProjectX.Services;
using CynoDor.ProjectX.ViewModels;
using CynoDor.SharedUI.ViewModel;
using ServiceManager = CynoDor.SharedUI.Services.ServiceManager;
using System;

namespace CynoDor.ProjectX.Manager.ViewModels
{
    public class AddMacroControlViewModel : BaseWindowViewModel
    {
        public MacroTypeEnum MacroType { get; set; }
        public Group Group { get; set; }
        public string MacroName { get; set; }

        public AddMacroControlViewModel(MacroTypeEnum type, Group group = null)
        {
            MacroType = type;
            Group = group;
        }

        public void Save()
        {
            // An empty name stops here, so nothing is created or added to the ribbon.
            if (MacroName.IsEmpty())
            {
                ServiceManager.GetService<IMessageBoxService>().Show("Name darf nicht leer sein", "Fehler");
                return;
            }

            MacroBl macroBl = new MacroBl();

            Macro newMacro = macroBl.CreateMacro(MacroType, Group, MacroName);
            if (newMacro == null)
            {
                ServiceManager.GetService<IMessageBoxService>().Show("Macroerstellung fehlgeschlagen", "Fehler");
                return;
            }

            // The ribbon is touched only after creation succeeded. Ribbon errors are shown in
            // AddMacroToRibbon but do not prevent the Accept call, so the stored macro remains.
            AddMacroToRibbon(newMacro);

            Accept();
        }

        private void AddMacroToRibbon(Macro newMacro)
        {
            try
            {
                Project2.ManagerRibbon.ManagerRibbonBl mr = new Project2.ManagerRibbon.ManagerRibbonBl();

                mr.AddMacro(newMacro, Group);
            }
            catch (Exception ex)
            {
                Globals.AppInfo.Message.Show(ex);
            }
        }
    }
}
