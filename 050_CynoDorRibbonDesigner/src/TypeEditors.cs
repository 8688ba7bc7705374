#region using
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing.Design;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using CynoDor.Gis.MapInfo64.Serializer;
using Control = CynoDor.Gis.MapInfo64.Serializer.Control;
using CynoDor.Icons.IconChooser.ViewModels;
using CynoDor.Icons.IconChooser.Views;
#endregion using

namespace CynoDor.RibbonDesigner
{
    /// <summary>
    /// Property grid editor offering a fixed list of values in a drop-down list.
    /// </summary>
    public abstract class ListTypeEditor : UITypeEditor
    {
        protected abstract IEnumerable GetValues(ITypeDescriptorContext context);

        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context) => UITypeEditorEditStyle.DropDown;

        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            var service = (IWindowsFormsEditorService)provider?.GetService(typeof(IWindowsFormsEditorService));
            if (service == null)
                return value;
            var list = new ListBox { BorderStyle = BorderStyle.None, Height = 120 };
            foreach (var item in GetValues(context))
                list.Items.Add(item);
            list.SelectedItem = value;
            list.Click += (s, e) => service.CloseDropDown();
            service.DropDownControl(list);
            return list.SelectedItem ?? value;
        }
    }

    public class BoolTypeEditor : ListTypeEditor
    {
        protected override IEnumerable GetValues(ITypeDescriptorContext context) => new[] { true, false };
    }

    public class EnumTypeEditor<T> : ListTypeEditor where T : struct
    {
        protected override IEnumerable GetValues(ITypeDescriptorContext context) => Enum.GetValues(typeof(T));
    }

    /// <summary>
    /// Requirement values: not set (None), True, False.
    /// </summary>
    public class BoolEnumTypeEditor : EnumTypeEditor<Control.BoolEnum>
    {
    }

    /// <summary>
    /// An enum whose None means "not set"; None is offered first.
    /// </summary>
    public class NoneableEnumTypeEditor<T> : ListTypeEditor where T : struct
    {
        protected override IEnumerable GetValues(ITypeDescriptorContext context) =>
            Enum.GetValues(typeof(T)).Cast<object>().OrderBy(v => v.ToString() == "None" ? 0 : 1).ToList();
    }

    /// <summary>
    /// Picks a file; start folder and filter come from the view item being edited.
    /// </summary>
    public class FileSelectorTypeEditor : UITypeEditor
    {
        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context) => UITypeEditorEditStyle.Modal;

        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            var vi = context?.Instance as MiUiBaseVI;
            var propertyName = context?.PropertyDescriptor?.Name;
            using (var dialog = new OpenFileDialog())
            {
                if (vi != null)
                {
                    dialog.InitialDirectory = vi.GetFileEditorInitialDirectory(propertyName);
                    dialog.Filter = vi.GetFileEditorFilter(propertyName);
                }
                return dialog.ShowDialog() == DialogResult.OK ? dialog.FileName : value;
            }
        }
    }

    /// <summary>
    /// Picks an icon with the icon chooser (034): from the item's icon DLL, or from the image
    /// files beside the program when the item has none.
    /// </summary>
    public class IconSelectorTypeEditor : UITypeEditor
    {
        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context) => UITypeEditorEditStyle.Modal;

        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            if (!(context?.Instance is MiUiImageVI vi))
                return value;
            var propertyName = context.PropertyDescriptor.Name;
            // The small icon hides the large ones and the other way round.
            var exclude = propertyName == nameof(MiUiImageVI.SmallIconName) ? IconType.Large : IconType.Small;
            var view = new IconChooserView(Directory.GetCurrentDirectory(), vi.IconDllFullName, value as string,
                vi.GetTitleAddition(propertyName), exclude)
            { Owner = vi.MainWindow };
            if (!view.WindowInitialized)
                return value;
            return view.ShowDialog() == true ? view.ViewModel.SelectedIcon : value;
        }
    }
}
