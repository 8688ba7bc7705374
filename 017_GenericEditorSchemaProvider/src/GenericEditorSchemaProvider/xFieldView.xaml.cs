using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace GenericEditorSchemaProvider
{
    public partial class xFieldView 
    {
    }
}
