using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using PropertyChanged;

namespace CynoDor.Project.Contracts.Entities
{
    [GeneratedCode("EF.Reverse.POCO.Generator", "2.37.4.0")]
    public partial class MetaDataConfig : INotifyPropertyChanged
    {
        #pragma warning disable 67
        public event PropertyChangedEventHandler PropertyChanged;

        public Guid Id { get; set; } = Guid.NewGuid();
        public string Typ { get; set; } // Typ (length: 255)
        public string Name { get; set; } // Name (length: 512)
        public string DataType { get; set; } // Datentyp (length: 255)
        public string Description { get; set; } // Beschreibung (length: 512)
        public string DefaultValue { get; set; } // Standardwert (length: 512)

        public string Values { get; set; } // Werteliste (length: 512)
        public bool Hide { get; set; } // ausblenden

        public string Category { get; set; } = " ";
    }
}
