/*
 * Wrappers over the WinForms message box that pick an icon and button set for each kind of
 * message. Unless a caption is given, it comes from GetTrademark on
 * AssemblyInfo.GetEntryAssembly(). Every overload ends in the four-argument Show.
 */
using System.Windows.Forms;
using CynoDor.Extensions.ReflectionExtensions;


namespace CynoDor.Shared.Tools
{
	/// <summary>
	/// Inside this namespace the name shadows System.Windows.Forms.MessageBox, which is why the
	/// final call spells out the full type name.
	/// </summary>
	public class MessageBox
	{

		public static DialogResult ShowInfo(string msg)
		{
			return Show(msg, MessageBoxIcon.Asterisk, MessageBoxButtons.OK);
		}


		public static DialogResult ShowWarning(string msg)
		{
			return Show(msg, MessageBoxIcon.Exclamation, MessageBoxButtons.OK);
		}


		public static DialogResult ShowError(string msg)
		{
			return Show(msg, MessageBoxIcon.Hand, MessageBoxButtons.OK);
		}


		public static DialogResult ShowYesNo(string msg)
		{
			return Show(msg, MessageBoxIcon.Question, MessageBoxButtons.YesNo);
		}

		public static DialogResult ShowYesNo(string msg, string caption)
		{
			return Show(msg, caption, MessageBoxIcon.Question, MessageBoxButtons.YesNo);
		}

		public static DialogResult ShowYesNoCancel(string msg)
		{
			return Show(msg, MessageBoxIcon.Question, MessageBoxButtons.YesNoCancel);
		}


		public static DialogResult ShowRetry(string msg)
		{
			// Retry prompts use the question icon with Retry and Cancel buttons.
			return Show(msg, MessageBoxIcon.Question, MessageBoxButtons.RetryCancel);
		}


		public static DialogResult Show(string msg, MessageBoxIcon icon, MessageBoxButtons buttons)
		{
			return Show(msg, AssemblyInfo.GetEntryAssembly().GetTrademark(), icon, buttons);
		}


		/// <summary>
		/// The arguments are reordered to match the WinForms signature, which takes buttons before
		/// icon.
		/// </summary>
		public static DialogResult Show(string msg, string caption, MessageBoxIcon icon, MessageBoxButtons buttons)
		{
			return System.Windows.Forms.MessageBox.Show(msg, caption, buttons, icon);
		}
	}
}
