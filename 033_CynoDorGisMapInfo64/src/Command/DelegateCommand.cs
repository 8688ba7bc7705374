/*
 * Implements a WPF ICommand over an action that receives both a fixed CmdControlInfo and the
 * command argument. The four constructors chain into one that stores the control info, the action,
 * an optional predicate and a fallback string. CanExecute and Execute use CommandParameter in
 * place of a null argument, so a command bound without an explicit argument still gets the
 * configured string. CmdControlInfo is a small snapshot of a ribbon Control's name, toggle flag
 * and type.
 */
using System;
using System.Windows.Input;
using CynoDor.Gis.MapInfo64.Serializer;
using static CynoDor.Gis.MapInfo64.Serializer.Control;

namespace CynoDor.Gis.MapInfo64.Command
{
    /// <summary>
    /// Like SimpleCommand, but Execute also receives the CmdControlInfo, and a null parameter falls
    /// back to CommandParameter.
    /// </summary>
    internal class DelegateCommand : ICommand
    {
        public DelegateCommand()
        {
        }

        private readonly CmdControlInfo _controlInfo;
        private readonly Predicate<object> _canExecute;
        private readonly Action<CmdControlInfo, object> _execute;

        public event EventHandler CanExecuteChanged;

        public DelegateCommand(CmdControlInfo controlInfo, Action<CmdControlInfo, object> execute)
            : this(controlInfo, execute, null, (string) null)
        {
        }

        public DelegateCommand(CmdControlInfo controlInfo, Action<CmdControlInfo, object> execute, string commandParameter)
            : this(controlInfo, execute, null, commandParameter)
        {

        }

        public DelegateCommand(CmdControlInfo controlInfo, Action<CmdControlInfo, object> execute, Predicate<object> canExecute)
            :this(controlInfo,execute, canExecute, (string) null)
        {
        }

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
            // With no predicate the command is always enabled, and the CommandParameter fallback
            // is never reached.
            if (_canExecute == null)
                return true;

            // The fallback CommandParameter may itself be null, so the predicate must accept null.
            if (parameter == null)
                parameter = CommandParameter;

            return _canExecute(parameter);
        }

        public void Execute(object parameter)
        {
            if (parameter == null)
                parameter = CommandParameter;

            // The stored control info is passed on every call; e.g. Execute(null) with
            // CommandParameter "Open" calls _execute(_controlInfo, "Open").
            _execute(_controlInfo, parameter);
        }

        public void RaiseCanExecuteChanged()
        {
            // The command never raises this by itself, so WPF re-queries CanExecute only when a
            // caller invokes this method.
            CanExecuteChanged?.Invoke(this, EventArgs.Empty);
        }

    }

    public class CmdControlInfo
    {
        public string Name { get; set; }

        public bool IsToggle { get; set; }

        public TypeEnum Type { get; set; }

        public static CmdControlInfo FromControl(Control control)
        {
            return new CmdControlInfo
            {
                Name = control.Name,
                IsToggle = control.IsToggle.GetValueOrDefault(true),
                Type = control.Type
            };
        }
    }
}
