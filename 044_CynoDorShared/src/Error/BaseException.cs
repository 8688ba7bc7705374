using System;

namespace CynoDor.Shared.Error
{
	/// <summary>
	///  BaseException.
	/// </summary>
	public class BaseException : Exception
	{
		/// <summary>
		/// Error number of the app or external need.
		/// </summary>
		public int ErrorNumber
		{
			// No constructor sets this, so it stays 0 unless a caller assigns it. Only subclasses
			// can construct it, because both constructors are protected.
			get; set;
		}

		/// <summary>
		///  Base class for general exceptions.
		/// </summary>
		/// <param name="message">Exceptions exception</param>
		protected BaseException(string message) : base(message)
		{
		}

		/// <summary>
		///  Base class for general exceptions
		/// </summary>
		/// <param name="message">Exceptions exception</param>
		/// <param name="innerException"></param>
		protected BaseException(string message, Exception innerException)
			: base(message, innerException)
		{
		}
	}
}
