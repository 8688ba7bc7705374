using System;
using System.Drawing;


using System.Windows.Forms;








namespace Infragistics.Win.CalcEngine
{


























	/// <summary>
	/// The base class for other FormulaError event argumeents
	/// </summary>
	public abstract class FormulaErrorEventArgsBase : EventArgs
	{
		/// <summary>
		/// The context is kept as object and passed through untouched.
		/// </summary>
		private object context;
		private string errorDisplayText;

		/// <summary>
		/// Initializes a new instance of the <see cref="FormulaErrorEventArgsBase"/> class/
		/// </summary>
		/// <param name="context">The <see cref="IUltraCalcContext"/> for the control</param>
		/// <param name="errorDisplayText">The string representing the error</param>
		protected FormulaErrorEventArgsBase( object context, string errorDisplayText )
		{
			this.context = context;
			this.errorDisplayText = errorDisplayText;
		}

		/// <summary>
		/// Returns the <see cref="IUltraCalcContext"/>
		/// </summary>
		public object Context
		{
			get { return this.context; }
		}

		/// <summary>
		/// Returns or sets the string representing the error
		/// </summary>
		public string ErrorDisplayText
		{
			get { return this.errorDisplayText; }
			// Writable so event handlers can replace the text shown for the error.
			set { this.errorDisplayText = value; }
		}
	}

	/// <summary>
	/// The event subtype for error events resulting from the execution of a formula
	/// </summary>
	public class FormulaCalculationErrorEventArgs : FormulaErrorEventArgsBase
	{
		/// <summary>
		/// Writable so a handler can substitute the value stored for the failed element; ErrorInfo
		/// stays read-only and keeps the original error.
		/// </summary>
		private object errorValue;
		private UltraCalcErrorValue errorInfo;
		private Icon errorIcon;

		/// <summary>
		/// Initializes a new instance of the <see cref="FormulaCalculationErrorEventArgs"/> class
		/// </summary>

		
		public FormulaCalculationErrorEventArgs(object context, string errorDisplayText, object errorValue, UltraCalcErrorValue errorInfo,  Icon errorIcon) : base(context, errorDisplayText)		
		
		{
			this.errorValue = errorValue;
			this.errorInfo = errorInfo;
			this.errorIcon = errorIcon;
		}

		/// <summary>
		/// Returns or sets the computed element's value 
		/// </summary>
		public object ErrorValue
		{
			get { return this.errorValue; }
			set { this.errorValue = value; }
		}

		/// <summary>
		/// Read-only. Returns the associated <see cref="UltraCalcErrorValue"/>
		/// </summary>
		public UltraCalcErrorValue ErrorInfo
		{
			get { return this.errorInfo; }
		}

		/// <summary>
		/// Returns or sets the <see cref="Icon"/> to display for the error
		/// </summary>
		public Icon ErrorDisplayIcon
		{
			get { return this.errorIcon; }
			set { this.errorIcon = value; }
		}
	}








}
