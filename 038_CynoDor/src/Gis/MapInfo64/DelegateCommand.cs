/*
 * Implements WPF's ICommand by forwarding Execute to a stored action that also receives a fixed
 * CmdControlInfo, with an optional predicate deciding CanExecute. A string CommandParameter stands
 * in whenever the bound parameter is null. Change notification is manual: callers must invoke
 * RaiseCanExecuteChanged so bound controls query CanExecute again.
 */
using System;
using System.Windows.Input;
using System.Windows;

namespace CynoDor.Gis.MapInfo64
{

    class DelegateCommand : ICommand
    {
        readonly CmdControlInfo _controlInfo;
        readonly Predicate<object> _canExecute;
        readonly Action<CmdControlInfo, object> _execute;

        /// <summary>
        /// Leaves every field null, so Execute on such an instance has no action to call and
        /// throws.
        /// </summary>
        public DelegateCommand()
        { }

        public DelegateCommand(CmdControlInfo controlInfo, Action<CmdControlInfo, object> execute)
            : this(controlInfo, execute, null, null)
        { }

        public DelegateCommand(CmdControlInfo controlInfo, Action<CmdControlInfo, object> execute, string commandParameter)
            : this(controlInfo, execute, null, commandParameter)
        { }

        public DelegateCommand(CmdControlInfo controlInfo, Action<CmdControlInfo, object> execute, Predicate<object> canExecute)
            : this(controlInfo, execute, canExecute, null)
        { }

        /// <summary>
        /// Every other constructor except the parameterless one chains here, passing null for
        /// whichever of predicate and parameter it omits.
        /// </summary>
        public DelegateCommand(CmdControlInfo controlInfo, Action<CmdControlInfo, object> execute, Predicate<object> canExecute, string commandParameter)
        {
            _controlInfo = controlInfo;
            _execute = execute;
            _canExecute = canExecute;
            CommandParameter = commandParameter;
        }

        public string CommandParameter { get; set; }


        /// <summary>
        /// A null binding parameter is replaced by CommandParameter, so a button can carry a fixed
        /// string. Without a predicate the command can always execute.
        /// </summary>
        public bool CanExecute(object parameter)
        {
            if (parameter == null)
            {
                parameter = CommandParameter;
            }

            return _canExecute == null ? true : _canExecute(parameter);
        }

        public void Execute(object parameter)
        {
            // Same substitution as in CanExecute, so the predicate and the action see the same
            // value for a given binding.
            if (parameter == null)
            {
                parameter = CommandParameter;
            }

            _execute(_controlInfo, parameter);
        }

        public event EventHandler CanExecuteChanged;

        /// <summary>
        /// Raised with this command as sender and empty arguments; with no subscribers nothing
        /// happens.
        /// </summary>
        public void RaiseCanExecuteChanged()
        {
            if (CanExecuteChanged != null)
            {
                CanExecuteChanged(this, EventArgs.Empty);
            }
        }
    }
}
