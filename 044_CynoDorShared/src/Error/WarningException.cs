namespace CynoDor.Shared.Error
{
	/// <summary>
	///  Simple exception to display a warning.
	/// </summary>
	public class WarningException : BaseException
	{

		/// <summary>
		///  Simple exception to display a warning.
		/// </summary>
		/// <param name="message">Warning that should be displayed.</param>
		public WarningException(string message) : base(message)
		{
		}

		/// <summary>
		///  Warning with its error number (as CynoDor.Gis throws them).
		/// </summary>
		public WarningException(string message, int errorNumber) : base(message)
		{
			ErrorNumber = errorNumber;
		}

	}
}
