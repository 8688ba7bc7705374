/*
 * Hosts the macro manager in a window. It opens a ManagerControlViewModel in user context for the
 * given group, macro type and mode, titles itself from the macro type's description and copies the
 * control's computed size. When the view is attached it sizes the window and hands it to the
 * control, whose dispatcher-based selection and add handlers need it. On close it disposes the
 * control.
 */
using System;
using System.Windows;
using CynoDor.Project.ManagementData;
using CynoDor.ProjectX.ViewModels;
using CynoDor.SharedUI.ViewModel;
using CynoDor.Extensions;

namespace CynoDor.ProjectX.Manager.ViewModels
{
    public sealed class ManagerViewModel : BaseWindowViewModel
    {
        /// <summary>
        /// The defaults open the full manager for Syntax macros with no group.
        /// </summary>
        public ManagerViewModel(Group group = null, MacroTypeEnum type = MacroTypeEnum.Syntax, ManagerControlViewModel.ControlModeEnum controlMode = ManagerControlViewModel.ControlModeEnum.Full)
        {
            this.HelpId = 90002;
            this.HelpConfig = "CynoDor_Project";
            this.MacroType = type;
            this.DisplayName = this.MacroType.GetEnumDescription() + " Assistent";
            this.ManagerControl = new ManagerControlViewModel(group, ManagerControlViewModel.ContextTypeEnum.User, type, controlMode);           
            // The size is copied once; later changes to the control's size are not passed on.
            this.ComputedWidth = this.ManagerControl.ComputedWidth;
            this.ComputedHeight = this.ManagerControl.ComputedHeight;
        }

        private double _ComputedWidth;
        public double ComputedWidth
        {
            get { return _ComputedWidth; }
            set
            {
                if (_ComputedWidth == value) return;
                _ComputedWidth = value;
                OnPropertyChanged(PropertySupport.ExtractPropertyName(() => ComputedWidth));
            }
        }
        private double _ComputedHeight;
        public double ComputedHeight
        {
            get { return _ComputedHeight; }
            set
            {
                if (_ComputedHeight == value) return;
                _ComputedHeight = value;
                OnPropertyChanged(PropertySupport.ExtractPropertyName(() => ComputedHeight));
            }
        }

        private MacroTypeEnum _MacroType;
        public MacroTypeEnum MacroType
        {
            get { return _MacroType; }
            set
            {
                if (_MacroType == value) return;
                _MacroType = value;
                OnPropertyChanged(PropertySupport.ExtractPropertyName(() => MacroType));
            }
        }

        private ManagerControlViewModel _ManagerControl;
        public ManagerControlViewModel ManagerControl
        {
            get { return _ManagerControl; }
            set
            {
                if (object.Equals(_ManagerControl, value)) return;
                _ManagerControl = value;
                OnPropertyChanged(PropertySupport.ExtractPropertyName(() => ManagerControl));
            }
        }

        protected override async System.Threading.Tasks.Task OnDeactivateAsync(bool close, System.Threading.CancellationToken cancellationToken)
        {
            await base.OnDeactivateAsync(close, cancellationToken);
            // A plain deactivation keeps the control alive; only closing disposes it.
            if (close == false)
                return;
            this.ManagerControl.Dispose();
        }
        protected override void OnViewAttached(object view, object context)
        {
            base.OnViewAttached(view, context);
            var formWindow = this.GetView() as Window;
            // Only a Window view is sized; any other view leaves the control without a Window, so
            // its dispatcher-based handlers do nothing.
            if (formWindow == null)
                return;
            formWindow.Width = this.ComputedWidth;
            formWindow.Height = this.ComputedHeight;
            // Giving the control the window enables its dispatcher calls for selection changes and
            // newly added macros.
            this.ManagerControl.Window = (Window)this.GetView();
        }
    }
}
