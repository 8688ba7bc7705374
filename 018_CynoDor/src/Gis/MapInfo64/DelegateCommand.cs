using System;
using System.Windows.Input;

namespace CynoDor.Gis.MapInfo64
{
    /// <summary>
    /// ICommand for ribbon controls. It hands the control's info to the execute action, so one
    /// handler can serve several controls.
    /// </summary>
    internal class DelegateCommand : ICommand
    {
        public event EventHandler CanExecuteChanged;

        private readonly CmdControlInfo _controlInfo = null;

        private readonly Predicate<object> _canExecute;
        private readonly Action<CmdControlInfo, object> _execute;

        public DelegateCommand()
        { }

        /// <summary>
        /// create a new Delegate command for the ribbon control
        /// </summary>
        /// <param name="controlInfo"></param>
        /// <param name="execute"></param>
        public DelegateCommand(CmdControlInfo controlInfo, Action<CmdControlInfo, object> execute)
            : this(controlInfo, execute, null, null)
        { }

        /// <summary>
        /// create a new Delegate command for the ribbon control
        /// </summary>
        /// <param name="controlInfo"></param>
        /// <param name="execute"></param>
        /// <param name="commandParameter"></param>
        public DelegateCommand(CmdControlInfo controlInfo, Action<CmdControlInfo, object> execute, string commandParameter)
            : this(controlInfo, execute, null, commandParameter)
        { }


        /// <summary>
        /// create a new Delegate command for the ribbon control
        /// </summary>
        /// <param name="controlInfo"></param>
        /// <param name="execute"></param>
        /// <param name="canExecute"></param>
        public DelegateCommand(CmdControlInfo controlInfo, Action<CmdControlInfo, object> execute, Predicate<object> canExecute)
            : this(controlInfo, execute, canExecute, null)
        { }
        
        /// <summary>
        /// create a new Delegate command for the ribbon control
        /// </summary>
        /// <param name="controlInfo"></param>
        /// <param name="execute"></param>
        /// <param name="canExecute"></param>
        /// <param name="commandParameter"></param>
        public DelegateCommand(CmdControlInfo controlInfo, Action<CmdControlInfo, object> execute, Predicate<object> canExecute, string commandParameter)
        {
            _controlInfo = controlInfo;
            _execute = execute;
            _canExecute = canExecute;
            CommandParameter = commandParameter;
        }

        public string CommandParameter { get; set; }

        public bool CanExecute(object parameter)
        {
            // Without a predicate the command can always execute.
            if (_canExecute == null)
                return true;

            // A null parameter falls back to the string given at construction. The predicate and
            // the action therefore see the same value when the binding sets no CommandParameter.
            if (parameter == null)
                parameter = CommandParameter;

            return _canExecute(parameter);
        }

        public void Execute(object parameter)
        {
            if (parameter == null)
                parameter = CommandParameter;

            // The control info is passed first so the handler can tell controls apart by name,
            // toggle flag and type.
            _execute(_controlInfo, parameter);
        }

        /// <summary>
        /// CanExecuteChanged is not tied to CommandManager. WPF re-queries CanExecute only when
        /// this method is called.
        /// </summary>
        public void RaiseCanExecuteChanged()
        {
            CanExecuteChanged?.Invoke(this, EventArgs.Empty);
        }
    }
}
