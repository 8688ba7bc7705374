/*
 * Root of the module settings tree, where modules hold tables, tables hold columns, and each level
 * carries metadata, plus its XML round trip. Serialize and Deserialize share one lazily created
 * static XmlSerializer; both log exceptions to Globals.Info.Protocol and return null instead of
 * throwing.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Xml;
using System.IO;

namespace CynoDor.Project.Contracts.Entities.Defaults1
{
	[XmlRoot("ModuleSettings")]
	public class ModuleSettings
	{
		[XmlElement("Modules")]
		public List<ModuleSetting> Modules { get; set; }

		/// <summary>
		/// Shared by Serialize and Deserialize and built on first use; GetNestedTypes supplies
		/// extra known types, an empty array here since ModuleSettings declares none.
		/// </summary>
		private static XmlSerializer _serializer;

		public ModuleSettings()
		{
			Modules = new List<ModuleSetting>();
		}

		public string Serialize()
		{
			using (StringWriter textWriter = new StringWriter())
			{
				try
				{
					var types = typeof(ModuleSettings).GetNestedTypes();
					XmlSerializer serializer = _serializer ?? (_serializer = new XmlSerializer(typeof(ModuleSettings), types));
					serializer.Serialize(textWriter, this);
					return textWriter.ToString();
				}
				catch (Exception ex)
				{
					Globals.Info.Protocol.Write(ex);
				}
			}
			return null;
		}

		public static ModuleSettings Deserialize(string xmlstring)
		{
			ModuleSettings obj = null;
			// Empty input or text not starting with '<' yields a new empty ModuleSettings, whereas
			// XML that fails to parse returns null after logging.
			if (string.IsNullOrEmpty(xmlstring) || !xmlstring.StartsWith("<"))
			{
				return new ModuleSettings();
			}

			using (StringReader textReader = new StringReader(xmlstring))
			{
				using (XmlTextReader reader = new XmlTextReader(textReader))
				{
					reader.XmlResolver = null;
					try
					{
						var types = typeof(ModuleSettings).GetNestedTypes();
						XmlSerializer serializer = _serializer ?? (_serializer = new XmlSerializer(typeof(ModuleSettings), types));
						obj = (ModuleSettings)serializer.Deserialize(reader);
					}
					catch (Exception ex)
					{
						Globals.Info.Protocol.Write(ex);
					}
				}
			}
			return obj;
		}
	}
}
