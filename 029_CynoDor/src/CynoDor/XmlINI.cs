using System;
using System.Linq;
using System.IO;

namespace CynoDor
{
    /// <summary>
    /// Klasse zum Einlesen einer ini-Datei. Die Datei muss im XML-Format vorliegen!
    /// Sie besteht aus Sektionen, Namen und (Schlüssel-)Wert.
    /// Beispiel:
    /// <Ini>
    ///   <Table Name="tblLB">
    ///     <NrComponent>LB</NrComponent>
    ///   </Table>
    ///   <Table Name="tblTabellenDetail">
    ///     <NrWorkstation>Probe</NrWorkstation>
    ///     <DefaultTableName>BOSA</DefaultTableName>
    ///   </Table>
    /// </Ini>
    /// Die Funktionsnamen entsprechen weitgehend denen der Windows API-Funktionen.
    /// </summary>
    public class XmlINI
    {

        /// <summary>
        /// These key names are shared with callers that read the database connection entries;
        /// changing a value here changes which element is looked up in existing files.
        /// </summary>
        public const string ElementnameSqlServer = "Server";
        public const string ElementnameSqlDatabase = "Database";
        public const string ElementnameSqlIntegratedSecurity = "IntegratedSecurity";
        public const string ElementnameSqlUserName = "SqlUserName";
        public const string ElementnameSqlUserPassword = "SqlUserPassword";

        private string _FileName;

        private System.Xml.Linq.XDocument _document;

        private System.Xml.Linq.XElement _rootElement;

        /// <summary>
        /// Konstruktor mit dem Standardnamen.
        /// Die Datei liegt im Anwendungsverzeichnis.
        /// </summary>
        public XmlINI()
            : this(Path.Combine(new Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly()).DirectoryPath, "CynoDor.Config.xml"))
        {

        }

        /// <summary>
        /// Konstruktor mit Angabe des Namens (und des Verzeichnisses)
        /// </summary>
        /// <param name="fName"></param>
        /// <remarks>fName muss das vollständige Verzeichnis enthalten.</remarks>
        public XmlINI(string fName)
        {


            // The constructor only stores the path. The file is read lazily on first access to
            // Document, so a missing or malformed file only shows up at the first Get or Write
            // call.
            try
            {
                FileName = fName;

            }
            catch (Exception ex)
            {
                throw (new Exception(string.Format("Fehler beim Auslesen der Datei {0}.", FileName)));
            }
        }


        /// <summary>
        /// Name einschließlich Pfad
        /// </summary>
        /// <value></value>
        /// <returns></returns>
        /// <remarks></remarks>
        private string FileName
        {
            get { return _FileName; }
            set
            { _FileName = value; }
        }

        /// <summary>
        /// XML-Objekt, das den INI-Inhalt enthält.
        /// </summary>
        private System.Xml.Linq.XDocument Document
        {
            get
            {
                // The parsed document is cached. Changes made to the file on disk are not seen
                // until Refresh clears the cache. If the file does not exist, an in-memory
                // document with an empty Ini root is used, and the file is only created by the
                // first write.
                if (_document == null)
                {
                    // Wenn die Datei existiert, parsen
                    if (System.IO.File.Exists(FileName))
                    {
                        // The file is read into a string first, so it is closed again before
                        // parsing starts.
                        string content = System.IO.File.ReadAllText(FileName);
                        var settings = new System.Xml.XmlReaderSettings();
                        settings.DtdProcessing = System.Xml.DtdProcessing.Parse;
                        // Without a resolver, external references declared in a DTD are not loaded
                        // while parsing.
                        settings.XmlResolver = null;
                        // Whitespace-only nodes are dropped, so the indentation that Save writes
                        // does not come back as extra text nodes on the next load.
                        settings.IgnoreWhitespace = true;
                        using (var reader = System.Xml.XmlReader.Create(new StringReader(content), settings))
                        {
                            _document = System.Xml.Linq.XDocument.Load(reader);
                        }
                    }
                    else
                    {
                        // Wenn nicht, das "leere" Dokument erzeugen
                        _document = new System.Xml.Linq.XDocument(
                            new System.Xml.Linq.XDeclaration("1.0", null, null),
                            new System.Xml.Linq.XElement(System.Xml.Linq.XName.Get("Ini"))
                        );

                    }
                }
                return _document;
            }
        }

        /// <summary>
        /// XML-RootElement der oben geparsten Datei
        /// </summary>
        private System.Xml.Linq.XElement RootElement
        {
            get
            {
                if (_rootElement == null)
                {
                    // The root is cached separately from Document, and Refresh must clear both.
                    // Otherwise writes would go to the root of the old tree while reads use the
                    // new one.
                    _rootElement = Document.Root;
                }
                return _rootElement;
            }

        }

        #region "Überladungen für Lesen"

        /// <summary>
        /// Findet den angegebenen Namen und Schlüssel. 
        /// Wird er nicht gefunden wird der Standardwert geschrieben und zurückgegeben.
        /// </summary>
        /// <param name="section">XML-Element, Name siehe RootElementName</param>
        /// <param name="name">Attribut</param>
        /// <param name="key">(Element-) Name des Schlüssels</param>
        /// <param name="default">Standardwert</param>
        /// <returns></returns>
        public string GetString(string section, string name, string key, string @default)
        {
            // A missing key is not only defaulted but also written and saved, so every read of an
            // absent key rewrites the file. A key that exists with empty text returns "" rather
            // than the default.
            string Value;
            Value = ReadXMLString(section, name, key);
            if (Value == null)
            {
                Value = @default;
                // The default must not be null, because an element's Value cannot be set to null.
                WriteString(section, name, key, Value);
            }
            return Value;
        }

        /// <summary>
        /// Ermittelt ein XMLElement zur Section und der Key innerhalb,
        /// sonst wird der default-Wert geschrieben und zurückgegeben.
        /// </summary>
        /// <param name="section"></param>
        /// <param name="key"></param>
        /// <param name="default"></param>
        /// <returns></returns>
        public string GetString(string section, string key, string @default)
        {
            string Value;
            Value = ReadXMLString(section, key);
            if (Value == null)
            {
                Value = @default;
                WriteString(section, key, Value);
            }
            return Value;
        }

        /// <summary>
        /// Findet die angegebene Sektion für Name und key.
        /// Der Datentyp wird von Integer nach String konvertiert.
        /// Wird er nicht gefunden wird der Standardwert geschrieben und zurückgegeben.
        /// </summary>
        /// <param name="section">XML-Element, Name siehe RootElementName</param>
        /// <param name="name">Attribut</param>
        /// <param name="key">Schlüsselname</param>
        /// <param name="default">Standardwert</param>
        /// <returns></returns>
        /// <remarks>Die Funktion muss auf den richtigen XML-Wert konvertieren.</remarks>
        public int GetInteger(string section, string name, string key, int @default)
        {
            // The VB conversion rounds fractional text half to even, so "2.5" gives 2 and "3.5"
            // gives 4. Non-numeric text throws, and so does a value outside the int range.
            string Value;
            Value = ReadXMLString(section, name, key);
            if (Value != null)
            {
                return Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(Value);
            }
            else
            {
                // Only the absent case writes the default. Unparsable text is never overwritten.
                WriteInteger(section, name, key, @default);
            }
            return @default;
        }

        /// <summary>
        /// Findet die angegebene Sektion für key.
        /// Der Datentyp wird von Integer nach String konvertiert.
        /// Wird er nicht gefunden wird der Standardwert geschrieben und zurückgegeben.
        /// </summary>
        /// <param name="section">XML-Element, Name siehe RootElementName</param>
        /// <param name="key">Schlüsselname</param>
        /// <param name="default">Standardwert</param>
        /// <returns></returns>
        /// <remarks></remarks>
        public int GetInteger(string section, string key, int @default)
        {
            string Value;
            Value = ReadXMLString(section, key);
            if (Value != null)
            {
                return Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(Value);
            }
            else
            {
                WriteInteger(section, key, @default);
            }
            return @default;
        }

        /// <summary>
        /// Findet die angegebene Sektion für Name und key.
        /// Der Datentyp wird von Boolean nach String konvertiert.
        /// Wird er nicht gefunden wird der Standardwert geschrieben und zurückgegeben.
        /// </summary>
        /// <param name="section">XML-Element, Name siehe RootElementName</param>
        /// <param name="name">Attribut</param>
        /// <param name="key">Schlüsselname</param>
        /// <param name="default">Standardwert</param>
        /// <returns></returns>
        /// <remarks>Für eine funktionsfähige Konvertierung muss hier die erste Buchstabe True im detail sein.</remarks>
        public bool GetBoolean(string section, string name, string key, bool @default)
        {
            // Only text beginning with an uppercase "T" counts as true, so "true", "1" and "yes"
            // all read as false, and so does empty text. Values written through WriteBoolean are
            // "True" or "False", so they round-trip.
            string Value;
            Value = ReadXMLString(section, name, key);
            if (Value != null)
            {
                if (Value.StartsWith("T")){
                    return true;
                }else{
                    return false;
                }
            }
            else
            {
                WriteBoolean(section, name, key, @default);
            }
            return @default;
        }

        /// <summary>
        /// Ermittelt ein XMLElement zur Section und key,
        /// alles andere wird auf den Wert eines Boolean konvertiert.
        /// Sonst wird der default-Wert geschrieben und zurückgegeben.
        /// </summary>
        public bool GetBoolean(string section, string key, bool @default)
        {
            // The same rule applies here: only text starting with "T" is true.
            string Value;
            Value = ReadXMLString(section, key);
            if (Value != null)
            {
                if (Value.StartsWith("T")){
                    return true;
                }else{
                    return false;
                }
            }
            else
            {
                WriteBoolean(section, key, @default);
            }
            return @default;
        }
        #endregion

        #region "Überladungen für Schreiben"
        /// <summary>
        /// Findet die angegebene Sektion und legt den angegebenen Namen, key und value ab.
        /// </summary>
        /// <param name="section">XML-Element, Name siehe RootElementName</param>
        /// <param name="name">Attribut</param>
        /// <param name="key">Name des sonstigen Wertes</param>
        /// <param name="value">Wert</param>
        public void WriteString(string section, string name, string key, string value)
        {
            WriteXMLString(section, name, key, value);
        }

        /// <summary>
        /// Findet die angegebene Sektion und legt den angegebenen key, value ab.
        /// </summary>
        /// <param name="section">XML-Element, Name siehe RootElementName</param>
        /// <param name="key">Name des Wertes</param>
        /// <param name="value">Wert</param>
        /// <remarks></remarks>
        public void WriteString(string section, string key, string value)
        {
            WriteXMLString(section, key, value);
        }

        /// <summary>
        /// Findet die angegebene Sektion und legt den angegebenen Namen, key und value ab.
        /// Der Wert wird von einem Integer in einen String konvertiert.
        /// </summary>
        /// <param name="section">XML-Element, Name siehe RootElementName</param>
        /// <param name="name">Attribut</param>
        /// <param name="key">Name des Wertes</param>
        /// <param name="value">Wert</param>
        public void WriteInteger(string section, string name, string key, int value)
        {
            // Integers are stored as plain decimal text, which GetInteger reads back unchanged.
            WriteXMLString(section, name, key, value.ToString());
        }

        /// <summary>
        /// Findet die angegebene Sektion und legt den angegebenen key und value ab.
        /// Der Wert wird von einem Integer in einen String konvertiert.
        /// </summary>
        /// <param name="section">XML-Element, Name siehe RootElementName</param>
        /// <param name="key">Name des Wertes</param>
        /// <param name="value">Wert</param>
        public void WriteInteger(string section, string key, int value)
        {
            WriteXMLString(section, key, value.ToString());
        }

        /// <summary>
        /// Findet die angegebene Sektion und legt den angegebenen Namen, key und value ab.
        /// Der Wert wird von einem Boolean in einen String konvertiert.
        /// </summary>
        /// <param name="section">XML-Element, Name siehe RootElementName</param>
        /// <param name="name">Attribut</param>
        /// <param name="key">Name des Wertes</param>
        /// <param name="value">Wert</param>
        public void WriteBoolean(string section, string name, string key, bool value)
        {
            WriteXMLString(section, name, key, value.ToString());
        }

        /// <summary>
        /// Findet die angegebene Sektion und legt den angegebenen Key und Wert ab.
        /// Der Wert wird von einem Boolean in einen String konvertiert.
        /// </summary>
        public void WriteBoolean(string section, string key, bool value)
        {
            WriteXMLString(section, key, value.ToString());
        }
        #endregion

        #region "Private Überladungen für Lesen"

        /// <summary>
        /// Liest den Wert für den übergebenen Schlüssel und den anzugebenen Namen.
        /// </summary>
        /// <param name="section">XML-Element, Name siehe RootElementName</param>
        /// <param name="name">Attribut</param>
        /// <param name="key">Schlüssel</param>
        /// <returns></returns>
        private string ReadXMLString(string section, string name, string key)
        {
            // The count check guards First, which would throw on an empty sequence. Elements match
            // on their tag and on an exactly equal, case-sensitive Name attribute. If several
            // sections match, the first in document order wins, which is also the one
            // WriteXMLString updates.
            var SectionElementCount = (from e in RootElement.Elements()
                              where e.Name == section && e.Attribute("Name") != null && Microsoft.VisualBasic.CompilerServices.Operators.CompareString(e.Attribute("Name").Value, name, false) == 0
                              select e).Count();

            string Value=null;

            if (SectionElementCount > 0)
            {
                var Element = (from e in RootElement.Elements()
                               where e.Name == section && e.Attribute("Name") != null && Microsoft.VisualBasic.CompilerServices.Operators.CompareString(e.Attribute("Name").Value, name, false) == 0
                               select e).First();

                Value = GetValue(Element, key);
            }

            //null wird zurückgegeben, wenn das Element nicht existiert
            return Value;
        }

        /// <summary>
        /// Liest den Wert für den übergebenen Schlüssel.
        /// </summary>
        /// <param name="section">XML-Element, Name siehe RootElementName</param>
        /// <param name="key">Schlüssel</param>
        /// <returns></returns>
        private string ReadXMLString(string section, string key)
        {
            // Only the tag is matched here. A section that carries a Name attribute is therefore
            // found as well, so this overload can read or write a named section that has the same
            // tag.
            var SectionElementCount = (from e in RootElement.Elements() 
                              where e.Name ==section select e).Count();

            string Value=null;

            if (SectionElementCount > 0)
            {
                var Element = (from e in RootElement.Elements() where e.Name == section select e).First();

                Value = GetValue(Element, key);
            }

            //null wird zurückgegeben, wenn das Element nicht existiert
            return Value;
        }

        /// <summary>
        /// Only direct children of the section are keys. Value joins the text of all descendants,
        /// so a key with child elements returns their combined text. The method returns null only
        /// when the key is absent, never when it is empty.
        /// </summary>
        private string GetValue(System.Xml.Linq.XElement element,string key)
        {
            if ((from e in element.Elements() where e.Name==key select e).Count() > 0)
            {
                return ((from e in element.Elements()
                         where e.Name == key
                         select e)).First().Value;
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Schreibt den angegebenen Wert
        /// </summary>
        /// <param name="section">XML-Element, Name siehe RootElementName</param>
        /// <param name="name">Attribut</param>
        /// <param name="key">Schlüssel</param>
        /// <param name="value">Wert</param>
        private void WriteXMLString(string section, string name, string key, string value)
        {
            // Save runs in finally, so the file is written even when building an element fails,
            // for example on a section or key that is not a valid XML name. Whatever was changed
            // before the failure is saved, and the exception still propagates.
            try
            {
                //Prüfen, ob die Section existiert. Wenn nicht, erzeugen und anhängen.
                var sectionElement = (from e in RootElement.Elements()
                                      where e.Name == section && e.Attribute("Name") != null && Microsoft.VisualBasic.CompilerServices.Operators.CompareString(e.Attribute("Name").Value, name, false) == 0
                                      select e).FirstOrDefault();
                if (sectionElement == null)
                {
                    // The new section carries the Name attribute, so the named lookups in
                    // ReadXMLString find it on the next call.
                    sectionElement = new System.Xml.Linq.XElement(section);
                    sectionElement.SetAttributeValue("Name", name);
                    RootElement.Add(sectionElement);
                }

                //Prüfen, ob Key vorhanden ist, sonst anlegen.
                var keyElement = (from e in sectionElement.Elements()
                                  where e.Name == key
                                  select e).FirstOrDefault();

                if (keyElement == null)
                {
                    keyElement = new System.Xml.Linq.XElement(key);
                    sectionElement.Add(keyElement);
                }
                // Setting Value replaces all content of the key element with a single text node.
                // Special characters are escaped when saving.
                keyElement.Value = value;
            }
            finally
            {
                Save();
            }
        }

        /// <summary>
        /// Schreibt den angegebenen Wert
        /// </summary>
        /// <param name="section">XML-Element, Name siehe RootElementName</param>
        /// <param name="key">Schlüssel</param>
        /// <param name="value">Wert</param>
        private void WriteXMLString(string section, string key, string value)
        {
            // Each call saves the whole file, so setting n keys writes the file n times.
            try
            {
                //Prüfen, ob die Section existiert. Wenn nicht, erzeugen und anhängen.
                var sectionElement = (from e in RootElement.Elements()
                                      where e.Name == section 
                                      select e).FirstOrDefault();
                if (sectionElement == null)
                {
                    // The new section has no Name attribute, so the named overloads never match
                    // it.
                    sectionElement = new System.Xml.Linq.XElement(section);
                    RootElement.Add(sectionElement);
                }

                //Prüfen, ob Key vorhanden ist, sonst anlegen.
                var keyElement = (from e in sectionElement.Elements()
                                  where e.Name == key
                                  select e).FirstOrDefault();

                if (keyElement == null)
                {
                    keyElement = new System.Xml.Linq.XElement(key);
                    sectionElement.Add(keyElement);
                }
                keyElement.Value = value;
            }
            finally
            {
                Save();
            }
        }



        #endregion

        /// <summary>
        /// XML-Datend in FileName sichern.
        /// </summary>
        private void Save()
        {
            // Document.ToString() produces indented XML without the XML declaration. Passing false
            // as the append argument replaces the whole file every time.
            Microsoft.VisualBasic.FileIO.FileSystem.WriteAllText(FileName, Document.ToString(), false);
        }

        /// <summary>
        /// neu Einlesen erzwingen
        /// </summary>
        public void Refresh()
        {
            // No save is needed here, because every write has already been saved. The next access
            // reloads the file, or starts from an empty Ini root if the file is gone.
            _document = null;
            _rootElement = null;
        }

    }
}
