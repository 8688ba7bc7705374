namespace CynoDor.Shared.Tools
{
	using System.IO;
	using System.Text;

	/// <summary>
	/// The utf 8 string writer.
	/// </summary>
	public class Utf8StringWriter : StringWriter
	{
		#region Public Properties

		/// <summary>
		/// Gets the encoding.
		/// </summary>
		public override Encoding Encoding
		{
			get
			{
				return Encoding.UTF8;
			}
		}

		#endregion
	}
}
