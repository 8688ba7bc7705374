using Microsoft.VisualBasic;
using System;
using System.Windows;
using System.Text.RegularExpressions;
using System.IO;

namespace CynoDor
{
    /// <summary>
    /// Shared naming and XML helpers used by the workspace library.
    /// </summary>
    public static class Helpers
    {
        #region Helpers

        public static string GetNextFreeName(string baseName, Func<string, object> checkName, string suffixFormat = " {0}")
        {
            if (baseName.IsEmpty())
                baseName = "Neu";

            string result = "";
            // Stops at the first free name, or once i wraps past int.MaxValue in unchecked
            // arithmetic and turns negative.
            for (int i = 0; i >= 0; i++)
            {
                // Index 0 tries the bare name; with the default format "Neu" is followed by "Neu
                // 1", "Neu 2" and so on.
                result = baseName + (i == 0 ? "" : string.Format(suffixFormat, i.ToString()));
                var retVal = checkName(result);
                // The name counts as free when checkName returns null, converts to false, or
                // converts to a number of zero or less; any other reply tries the next index.
                if ((ReferenceEquals(retVal, null) || !retVal.ConvertToBoolean(true) || retVal.ConvertToInt(1) <= 0))
                    break;
            }

            return result;
        }
        /// <summary>
        /// Bildet zum Namen eine freien Kopier-Namen
        /// </summary>
        /// <param name="newUserName">Basisname</param>
        /// <param name="postfix">Ersetzungstext für Kopie</param>
        /// <returns>Kopier-Name</returns>
        public static string GetNextFreeCopyName(string newUserName, string postfix = " - Kopie")
        {
            var result = "";
            // InStr is 1-based and returns 0 when not found; Binary makes the match
            // case-sensitive.
            if (Strings.InStr(newUserName, postfix, Microsoft.VisualBasic.CompareMethod.Binary) > 0)
            {
                // Only names already carrying a bracketed counter after the postfix get
                // incremented.
                if (Strings.InStr(newUserName, string.Format("{0} (", postfix), Microsoft.VisualBasic.CompareMethod.Binary) > 0)
                {
                    var _regex = new Regex(@"\((.*?)\)");
                    // Without a numeric counter the postfix is appended again.
                    result = string.Format("{0}{1}", newUserName, postfix);
                    foreach (Match match in _regex.Matches(newUserName))
                    {
                        var sVal = match.Value.Replace("(", "");
                        sVal = sVal.Replace(")", "");
                        if (sVal.IsNumeric())
                        {
                            var n = Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(sVal) + 1;
                            // Each match rebuilds the result from the original name, so the last
                            // numeric group decides. Example: "Plan - Kopie (2)" gives "Plan -
                            // Kopie (3)".
                            result = newUserName.Replace(string.Format("{0} {1}", postfix, match.Value), string.Format("{0} ({1})", postfix, n.ToString()));
                        }
                    }
                }
                else
                {
                    // "Plan - Kopie" gives "Plan - Kopie (2)", because the first copy carries no
                    // number.
                    result = string.Format("{0} (2)", newUserName);
                }
            }
            else
            {
                // "Plan" gives "Plan - Kopie".
                result = string.Format("{0}{1}", newUserName, postfix);
            }
            return result;
        }



        #endregion

        #region XML-Serialisierung

        //Serialisierung des Objektes von T. 
        //WICHTIG: die zu serialisrende Eigenschaften in der T zugehörige Klasse müssen als Public definiert sein
        //der Rückgabewert ist ein String-Repräsentant des Objekts 

        /// <summary>
        /// Erstellt ein XML-Fragment aus einer Me-Instanz
        /// </summary>
        /// <param name="value">Instanz</param>
        /// <param name="indent">Falls true, wird eine formatierte Ausgabe verwendet</param>
        /// <returns>Instanz als XML</returns>
        public static string SerializeToString<T>(T value, bool indent = false )
        {
            // An empty namespace list keeps the xmlns:xsi and xmlns:xsd attributes off the root
            // element.
            var emptyNamepspaces = new System.Xml.Serialization.XmlSerializerNamespaces(
                new[] { System.Xml.XmlQualifiedName.Empty });

            // Uses the runtime type, so derived classes write their own members; a null value
            // fails here.
            var serializer = new System.Xml.Serialization.XmlSerializer(value.GetType());
            var settings = new System.Xml.XmlWriterSettings()
            {
                Indent = indent,
                OmitXmlDeclaration = true
            };

            using (StringWriter textWriter = new StringWriter())
            {
                using (System.Xml.XmlWriter xmlWriter = System.Xml.XmlWriter.Create(textWriter, settings))
                {
                    serializer.Serialize(xmlWriter, value, emptyNamepspaces);
                    return textWriter.ToString();
                }
            }
        }

        private static class XmlSerializerCache<T>
        {
            public static System.Xml.Serialization.XmlSerializer Serializer;
        }

        /// <summary>
        /// Erzeugt eine Instanz aus XML
        /// </summary>
        /// <param name="xmlString">XML</param>
        /// <param name="throwError">Falls true, wird ein Fehler erzeugt, anderenfalls wird eine neue Instanz erzeugt</param>
        /// <returns>Instanz aus XML</returns>
        public static T DeserializeFromString<T>(string xmlString, bool throwError = false) where T : new()
        {
            // Null, empty, or text with leading whitespace before "<" yields a default instance
            // without parsing.
            if (string.IsNullOrEmpty(xmlString) || !xmlString.StartsWith("<"))
                return new T(); //Keine gültige Info zum Einlesen

            using (TextReader textReader = new StringReader(xmlString))
            {
                using (var reader = new System.Xml.XmlTextReader(textReader))
                {
                    // No external resources are fetched while reading.
                    reader.XmlResolver = null;
                    try
                    {
                        // Nested types are registered so members typed as nested classes can be
                        // read.
                        var serializer = XmlSerializerCache<T>.Serializer ?? (XmlSerializerCache<T>.Serializer = new System.Xml.Serialization.XmlSerializer(typeof(T), typeof(T).GetNestedTypes()));
                        return (T)serializer.Deserialize(reader);
                    }
                    catch (Exception ex)
                    {
                        // Without throwError, malformed XML also yields a default instance, so
                        // callers cannot tell it apart from empty input.
                        if (throwError)
                        {
                            throw ;
                        }
                        else
                        {
                            return new T();
                        }
                    }
                }
            }
        }

        #endregion

    }
}
