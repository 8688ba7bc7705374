#region using
using System;
using System.IO;
using System.Xml.Linq;
using CynoDor.Gis.MapInfo64.Serializer;
#endregion using

namespace CynoDor.RibbonDesigner
{
    /// <summary>
    /// The ribbon file being edited (&lt;add-in name&gt;.Resources.xml), read and written through the
    /// SDK's serializer; the XML namespace of the file is kept on saving.
    /// </summary>
    public class AddInFile
    {
        /// <summary>
        /// Raised after a file was opened.
        /// </summary>
        public event AddInFileOpenHandler FileOpened;

        public string FileName { get; private set; }

        /// <summary>
        /// "Tools.Resources.xml" gives "Tools".
        /// </summary>
        public string AddInName => FileName.IsEmpty() ? string.Empty : Path.GetFileName(FileName).Replace(".Resources.xml", "").Replace(".xml", "");

        public string Namespace { get; private set; }

        public Ribbon Ribbon { get; private set; }

        /// <summary>
        /// The default XML namespace of the file's root element; empty when it has none.
        /// </summary>
        public string GetNamespaceFor(string fileName)
        {
            // Read as text: the serializer writes UTF-8 files whose declaration says utf-16.
            return XDocument.Parse(File.ReadAllText(fileName)).Root?.Name.NamespaceName ?? string.Empty;
        }

        /// <summary>
        /// Reads a ribbon file; groups and controls placed on MapInfo's own tabs (miName) are merged
        /// into the tree.
        /// </summary>
        public Ribbon OpenAndMergeMiUi(string fileName, string defaultNamespace, string miName, string addInName)
        {
            return Ribbon.Load(fileName, miName, addInName, defaultNamespace);
        }

        public Ribbon Open(string fileName)
        {
            if (!File.Exists(fileName))
                throw new FileNotFoundException(fileName);
            FileName = Path.GetFullPath(fileName);
            Namespace = GetNamespaceFor(FileName);
            Ribbon = OpenAndMergeMiUi(FileName, Namespace, "", AddInName);
            FileOpened?.Invoke(this);
            return Ribbon;
        }

        /// <summary>
        /// Writes the ribbon to the file (to another file when given: save as).
        /// </summary>
        public void Save(string fileName = null)
        {
            if (Ribbon == null)
                throw new InvalidOperationException("No ribbon file is open.");
            if (fileName.IsNotEmpty())
                FileName = Path.GetFullPath(fileName);
            Ribbon.VersionRibbonDesigner = typeof(AddInFile).Assembly.GetName().Version.ToString();
            // The ribbon licence is made for the customer of the designer's licence (none without one).
            Ribbon.Save(FileName, Licensing.Licensing.CurrentLicense.CustomerId, AddInName, null, Namespace.IsEmpty() ? null : Namespace);
        }
    }
}
