/*
 * Window view model that wraps an AddMacroControlViewModel for one macro type and optional group,
 * titles the window from the type's description, and hands the attached WPF window to the inner
 * view model.
 */
using CynoDor.Project.ManagementData;
using CynoDor.ProjectX.ViewModels;
using CynoDor.SharedUI.ViewModel;
using System.Windows;

namespace CynoDor.ProjectX.Manager.ViewModels
{
    public sealed class AddMacroViewModel : BaseWindowViewModel
    {
        public MacroTypeEnum MacroType { get; set; }

        public AddMacroControlViewModel AddMacroControl { get; set; }


        /// <summary>
        /// Defaults to the Tool type and sets help values, which the typed constructor alone does
        /// not set.
        /// </summary>
        public AddMacroViewModel()
            : this(MacroTypeEnum.Tool)
        {
            HelpId = 90002;
            HelpConfig = "CynoDor_Project";
        }

        public AddMacroViewModel(MacroTypeEnum type, Group group = null)
        {
            DisplayName = type.GetEnumDescription() + " hinzufügen";
            AddMacroControl = new AddMacroControlViewModel(type,group);
        }

        protected override void OnViewAttached(object view, object context)
        {
            base.OnViewAttached(view, context);
            if (!(GetView() is Window window)) return;
            AddMacroControl.Window = window;
        }
    }
}
