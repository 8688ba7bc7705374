/*
 * Generic flag helpers plus ribbon helpers. GetFlags and HasAny test Enum flags. The ribbon
 * helpers map the DEVELOPER tab to a "ProjectTabDeveloper" name, check group visibility, compare
 * Application with MapInfo names, and convert BoolEnum and OrientationEnum to bool? and WPF
 * Orientation.
 */
using System;
using System.Linq;
using CynoDor.Gis.MapInfo64.Contracts;
using CynoDor.Gis.MapInfo64.Serializer;
using static CynoDor.Gis.MapInfo64.Serializer.Control;

namespace CynoDor.Gis.MapInfo64.Extensions
{
    public static class Extensions
    {
        public static T[] GetFlags<T>(this T flagsEnumValue) where T : Enum
        {
            // Members of zero or below are dropped because HasFlag with zero is true for every
            // value; e.g. ChangeState.Caption | ChangeState.New gives [Caption, New], without
            // Unchanged.
            return Enum.GetValues(typeof(T))
                .Cast<T>()
                .Where(e => Convert.ToInt64(e) > 0 && flagsEnumValue.HasFlag(e))
                .ToArray();
        }

        public static bool HasAny<T>(this T item, T[] values) where T : Enum
        {
            // An empty array gives false; a zero-valued entry in values would match any item.
            return values.Any(value => item.HasFlag(value));
        }
    }

    public static class RibbonExtensions
    {
        public static string GetName(this Tab tab, string developerTabName)
        {
            // A non-empty developer tab name overrides the tab's own name, e.g. "X" gives
            // "ProjectTabDeveloperX" for every tab.
            if (!string.IsNullOrEmpty(developerTabName)) return $"ProjectTabDeveloper{developerTabName}";
            return tab.Name.IsEqual(@"DEVELOPER", true) ? "ProjectTabDeveloper" : tab.Name;
        }

        public static bool HasVisibleGroups(this Tab tab, bool ignoreFirstGroup = true)
        {
            if (!ignoreFirstGroup)
                return tab.Groups.Any(g => g.Visible.GetValueOrDefault(true));

            // The first group is excluded by reference and a null Visible counts as visible; a tab
            // with zero or one group returns false.
            return tab.Groups.Count > 1 && tab.Groups.Any(g => g != tab.Groups.First() && g.Visible.GetValueOrDefault(true));
        }

        public static string GetParentControlName(this Group group, string developerTabName)
        {
            if (!string.IsNullOrEmpty(developerTabName)) return $"ProjectTabDeveloper{developerTabName}";
            // Unlike GetName, a DEVELOPER parent appends the group's Application, e.g. Application
            // "Foo" gives "ProjectTabDeveloperFoo".
            return group.ParentControlName.IsEqual("DEVELOPER", true) ? "ProjectTabDeveloper" + group.Application : group.ParentControlName;
        }

        public static bool IsApplicationMapInfo(this IMiXml control)
        {
            return control.Application.IsEqual(@"MapInfo", true);
        }

        public static bool IsApplicationMapInfoRuntime(this IMiXml control)
        {
            return control.Application.IsEqual(@"MapInfoRT", true);
        }

        public static bool? ToBool(this BoolEnum? boolEnumValue)
        {
            if (boolEnumValue != null)
                switch (boolEnumValue.GetValueOrDefault())
                {
                    case BoolEnum.False:
                        return false;
                    case BoolEnum.True:
                        return true;
                }

            // Null, and any value not matched above, give null.
            return null;
        }

        public static System.Windows.Controls.Orientation ToWindowsControlsOrientation(
            this OrientationEnum orientationEnumValue)
        {
            // Every value other than Horizontal becomes Vertical.
            return orientationEnumValue == OrientationEnum.Horizontal
                ? System.Windows.Controls.Orientation.Horizontal
                : System.Windows.Controls.Orientation.Vertical;
        }
    }
}
