using System;
using System.ComponentModel;
using System.Windows.Input;

namespace CynoDor.SharedUI.Commands
{
    /// <summary>
    /// Wraps two delegates that receive the view model; the command parameter is ignored. Any
    /// property change of the view model raises CanExecuteChanged.
    /// </summary>
    public class ViewModelCommand<T> : ICommand where T : INotifyPropertyChanged
    {
        private readonly Func<T, bool> _canExecuteFunc;
        private readonly Action<T> _executeFunc;
        private readonly T _viewModel;

        public ViewModelCommand(T viewModel, Func<T, bool> canExecuteFunc, Action<T> executeFunc)
        {
            _viewModel = viewModel;
            _canExecuteFunc = canExecuteFunc;
            _executeFunc = executeFunc;
            _viewModel.PropertyChanged += (s, e) => Invalidate();
        }

        public event EventHandler CanExecuteChanged;

        public bool CanExecute(object parameter)
        {
            return _canExecuteFunc(_viewModel);
        }

        public void Execute(object parameter)
        {
            _executeFunc(_viewModel);
        }

        public void Invalidate()
        {
            CanExecuteChanged?.Invoke(this, EventArgs.Empty);
        }
    }
}
