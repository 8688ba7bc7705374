using System.Collections.Generic;
using System.Linq;

namespace CynoDor.MapAndReport.Tools.SSRSExport.Keyword
{
    /// <summary>
    /// A value the user gives before the export (Name/Wert in the shell); its keyword in the template is
    /// replaced by Value.
    /// </summary>
    public abstract class Prompt
    {
        protected Prompt(string name)
        {
            Name = name;
        }

        public string Name { get; }

        public string Value { get; set; }
    }

    /// <summary>
    /// Free text: #Prompt:Name#.
    /// </summary>
    public class PromptTextBox : Prompt
    {
        public PromptTextBox(string name) : base(name)
        {
        }
    }

    /// <summary>
    /// One of the given values: #Prompt:Name=a;b;c#; the first is preselected.
    /// </summary>
    public class PromptComboBox : Prompt
    {
        public PromptComboBox(string name, List<string> values) : base(name)
        {
            Values = values;
            Value = values.FirstOrDefault();
        }

        public List<string> Values { get; }
    }

    /// <summary>
    /// The scale of a map image whose scale keyword says Prompt; named after the image.
    /// </summary>
    public class PromptScale : Prompt
    {
        public PromptScale(string imageName) : base(imageName)
        {
        }
    }
}
