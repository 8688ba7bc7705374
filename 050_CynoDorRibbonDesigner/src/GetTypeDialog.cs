#region using
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using Type = CynoDor.Gis.MapInfo64.Serializer.Control.TypeEnum;
#endregion using

namespace CynoDor.RibbonDesigner
{
    /// <summary>
    /// Asks for a control type out of a list.
    /// </summary>
    public class GetTypeDialog : Window
    {
        readonly ListBox _list = new ListBox();

        public GetTypeDialog(List<Type> types)
        {
            Title = "Typ";
            Width = 250;
            Height = 300;
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            _list.ItemsSource = types;
            if (types.Count > 0)
                _list.SelectedIndex = 0;
            _list.MouseDoubleClick += (s, e) => DialogResult = true;
            var ok = new Button { Content = "OK", IsDefault = true, Margin = new Thickness(4) };
            ok.Click += (s, e) => DialogResult = true;
            var panel = new DockPanel();
            DockPanel.SetDock(ok, Dock.Bottom);
            panel.Children.Add(ok);
            panel.Children.Add(_list);
            Content = panel;
        }

        public Type SelectedType => _list.SelectedItem is Type type ? type : Type.NotSet;
    }
}
