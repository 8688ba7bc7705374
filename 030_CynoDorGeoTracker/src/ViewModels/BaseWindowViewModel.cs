/*
 * Base for Caliburn.Micro screens whose view is a WPF Window. It routes property-change calls to
 * Caliburn, and its Accept and Cancel actions close the bound window. F1 forwards the subclass's
 * HelpId to the "ShowHelp" subroutine.
 */
using System;
using System.Linq.Expressions;
using System.Reflection;
using System.Windows;
using System.Windows.Input;
using Caliburn.Micro;
using CynoDor.SharedUI.Annotations;

namespace CynoDor.GeoTracker.ViewModels
{
  public abstract class BaseWindowViewModel : Screen
  {
    public abstract int HelpId { get; }

    protected void OnPropertyChanged(string propertyName) => NotifyOfPropertyChange(propertyName);

    protected void OnPropertyChanged<TProperty>(Expression<Func<TProperty>> property) => NotifyOfPropertyChange(property);

    protected virtual Window MyView() => GetView() as Window;

    public virtual bool CanAccept() => true;

    public virtual void Accept()
    {
      // With no Window attached there is nothing to close, so Accept does nothing.
      Window window = MyView();
      if (window == null) return;
      // WPF throws if DialogResult is set on a window not opened with ShowDialog, so the private
      // flag is read first; if reflection cannot find it, the window just closes.
      FieldInfo field = typeof(Window).GetField("_showingAsDialog",
        BindingFlags.Instance | BindingFlags.NonPublic);
      if (field != null && (bool)field.GetValue(window)) window.DialogResult = true;
      window.Close();
    }

    public virtual bool CanCancel() => true;

    /// <summary>
    /// No DialogResult is set here, so a modal caller's ShowDialog returns false.
    /// </summary>
    public virtual void Cancel() => (GetView() as Window)?.Close();

    [Command]
    public virtual void KeyDown(ActionExecutionContext context)
    {
      // Events other than KeyEventArgs are ignored, and so is every key except F1.
      var e = context.EventArgs as KeyEventArgs;
      if (e == null) return;
      if (e.Key == Key.F1) Help();
    }

    public virtual void Help() =>
      Globals.Info.Addin.CallMapBasicSubroutine("ShowHelp", new[] { HelpId.ToString() });
  }
}
