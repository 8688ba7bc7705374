using System;
using System.IO;
using System.Drawing;

namespace CynoDor
{
	[System.Runtime.InteropServices.ComVisible(false)]
	public class Resource
	{
		private const string MsgResource = "Die Ressource {0} existiert nicht in der aktuellen Assembly.";

		// Methods
		public static Stream GetResourceStream(string name)
		{
			// The name is looked up relative to the namespace of Resource, so "a.ico" resolves to
			// "CynoDor.a.ico".
			Stream output = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(new Resource().GetType(), name);
			// A missing resource throws instead of returning null, so callers never get a null
			// stream.
			if (output == null)
			{
				throw new InvalidOperationException(string.Format(MsgResource, name));
			}
			return output;
		}

		public static Icon GetResourceIcon(string name)
		{
			return new Icon(Resource.GetResourceStream(name));
		}

		/// <summary>
		/// Any exception propagates to the caller, so true is returned only after the whole stream
		/// has been copied. An existing file at extractPath is overwritten.
		/// </summary>
		public static bool ExtractResource(string name, string extractPath)
		{
			Stream res = null;
			FileStream file_lgf = null;
			int data;    //data containers
			bool result;

			try
			{
				//Get a copy of the mentioned resource
				res = Resource.GetResourceStream(name);

				//Create a file stream for writing
				file_lgf = new FileStream(extractPath, FileMode.Create);

				//copy data stream per byte
				do
				{
					//Read the next byte of the resource
					data = res.ReadByte();

					//Write the byte to the file
					if (data > -1) file_lgf.WriteByte(Convert.ToByte(data));
				} while (data > -1);
				result = true;
			}
			finally
			{
				// Errors on close are swallowed so the writing stream is still closed and the
				// original exception is kept.
				try
				{
					//close resource stream
					if (res != null) res.Close();
				}
				catch (Exception) { }
				try
				{
					//Close the writing stream
					if (file_lgf != null) file_lgf.Close();
				}
				catch (Exception) { }
			}
			return result;
		}

		/// <summary>
		/// Never returns null: a missing or empty text yields "name: NoTextFound!".
		/// </summary>
		public static string GetResStr(string name)
		{
			try
			{
				string stringWert = CynoDor.Resources.Resources.ResourceManager.GetString(name);
				if (string.IsNullOrEmpty(stringWert))
				{
					stringWert = name + ": NoTextFound!";
				}
				return stringWert;
			}
			catch (Exception)
			{
				return name + ": NoTextFound!";
			}
		}

		/// <summary>
		/// If the text's placeholders don't match the arguments, the text is returned unformatted.
		/// </summary>
		public static string GetResStr(string name, string arg0)
		{
			string str = null;
			try
			{
				str = Resource.GetResStr(name);
				return string.Format(str, arg0);
			}
			catch (Exception)
			{
			}
			return str;
		}

		public static string GetResStr(string name, string arg0, string arg1)
		{
			string str = null;
			try
			{
				str = Resource.GetResStr(name);
				return string.Format(str, arg0, arg1);
			}
			catch (Exception)
			{
			}
			return str;
		}

		public static string GetResStr(string name, string arg0, string arg1, string arg2)
		{
			string str = null;
			try
			{
				str = Resource.GetResStr(name);
				return string.Format(str, arg0, arg1, arg2);
			}
			catch (Exception)
			{
			}
			return str;
		}
	}
}
