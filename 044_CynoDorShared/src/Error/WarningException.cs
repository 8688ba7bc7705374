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

	}
}
