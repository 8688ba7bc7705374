// Stand-in for Caliburn.Micro's ViewLocator (WPF): "X.ViewModels.FooViewModel" -> "X.Views.FooView" in the selected assemblies.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;

namespace Caliburn.Micro
{
    public static class ViewLocator
    {
        internal static readonly List<Assembly> Assemblies = new List<Assembly>();

        public static UIElement LocateForModel(object model)
        {
            var modelType = model.GetType();
            var name = modelType.FullName.Replace(".ViewModels.", ".Views.").Replace(".ViewModel.", ".View.");
            if (name.EndsWith("ViewModel")) name = name.Substring(0, name.Length - "Model".Length);
            var viewType = new[] { modelType.Assembly }.Concat(Assemblies)
                .Select(a => a.GetType(name)).FirstOrDefault(t => t != null);
            if (viewType == null)
                return new TextBlock { Text = "Cannot find view for " + modelType + "." };
            return (UIElement)Activator.CreateInstance(viewType);
        }
    }
}
