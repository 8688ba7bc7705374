namespace CynoDor.Shared.Error
{
	/// <summary>
	///  Simple exceptions to display ilformation.
	/// </summary>
	public class InfoException : BaseException
	{
		/// <summary>
		///  Simple exceptions to display ilformation.
		/// </summary>
		/// <param name="message">Information being displayed.</param>
		public InfoException(string message) : base(message)
		{
		}
	}
}
