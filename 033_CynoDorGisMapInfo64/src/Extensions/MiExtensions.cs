/*
 * Extension methods over MapInfo Pro add-in types. They read and set selection and check state
 * through type-tested casts of ribbon controls, look up columns by name, create docking info and
 * set docking properties, evaluate MapBasic functions with typed results, split a ribbon group's
 * collapsed-image string into icon DLL and icon name, escape MapBasic strings and map a Version to
 * a number.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Media;
using CynoDor.Gis.MapInfo64.Docking;
using MapInfo.Types;
using MapInfo.Types.Data;
using Color = System.Windows.Media.Color;
using Colors = System.Windows.Media.Colors;

namespace CynoDor.Gis.MapInfo64.Extensions
{
    public static class MiExtensions
    {
        public static IRibbonButtonControl GetCommandControl(this ICommandControl control)
        {
            // Returns null when the control is not a button.
            return control as IRibbonButtonControl;
        }

        public static IColumn GetColumn(this ITable table, string columnName)
        {
            // Matches case-insensitively under the current culture; the first match wins, and null
            // comes back when none matches.
            return table.Columns.FirstOrDefault(c => String.Equals(c.Name, columnName, StringComparison.CurrentCultureIgnoreCase));
        }


        public static bool IsSelected(this IMapInfoControl control)
        {
            // Non-button controls and null both count as not selected.
            return (control as IRibbonButtonControl)?.IsSelected == true;
        }

        public static void SetIsSelected(this IMapInfoControl control, bool isSelected)
        {
            var buttonControl = control as IRibbonButtonControl;          
            // Controls that are not buttons are left unchanged without error.
            if (buttonControl != null)
                buttonControl.IsSelected = isSelected;
        }

        public static bool IsChecked(this IMapInfoControl control)
        {
            return (control as IRibbonCheckBox)?.IsChecked == true;
        }

        public static void SetIsChecked(this IMapInfoControl control, bool isChecked)
        {
            var ribbonCheckBox = control as IRibbonCheckBox;
            if (ribbonCheckBox != null)
                ribbonCheckBox.IsChecked = isChecked;
        }

        public static DockingInfo GetDockingInfo(this IMapInfoPro miPro, IWindowInfo window)
        {
            return new DockingInfo(miPro, window);
        }

        public static void SetDockingProperty(this IMapInfoPro miPro, IWindowInfo window, DockingProperty property, Enum value)
        {
            // Property and value both go by their enum member names, e.g. DockingProperty.State
            // with DockingState.Float sends "State" and "Float".
            miPro.DockingManager.SetDockingManagerProperty(window, property.ToString(), value.ToString());
        }

        public static bool EvaluateMapBasicFunctionBool(this IMapBasicApplication mbApp, string functionName, params string[] parameters)
        {
            return mbApp.EvaluateMapBasicFunction(functionName, parameters).ToBool();
        }

        public static int EvaluateMapBasicFunctionInt(this IMapBasicApplication mbApp, string functionName, params string[] parameters)
        {

            return mbApp.EvaluateMapBasicFunction(functionName, parameters).ConvertTo(0);
        }

        public static string GetSmallIcon(this IRibbonControlGroup ctrlGrp)
        {
            var fileName = ctrlGrp.CollapsedImage.ToString().Split(';');
            return fileName.Length != 2 ? string.Empty : fileName[1].Replace(@"component/", "");
        }
        public static string GetIconDll(this IRibbonControlGroup ctrlGrp)
        {
            var fileName = ctrlGrp.CollapsedImage.ToString().Split(';');
            return fileName.Length != 2 ? string.Empty : fileName[0].Replace(@"pack://application:,,,/", "");
        }

        public static String ToMapBasicString(this String str)
        {
            // Doubles each double quote so the text can sit inside a MapBasic string literal, e.g.
            // a"b becomes a""b.
            return str.Replace("\"", "\"\"");

        }
        
        public static int ToMiVersion(this Version version)
        {
            // Only Major is used: version 17.0.3 gives 1700.
            return version.Major * 100; 
        }

    }
}
