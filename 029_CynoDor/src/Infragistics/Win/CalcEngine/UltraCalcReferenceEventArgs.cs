/*
 * Event data that carries one IUltraCalcReference, set at construction and exposed read-only, for
 * events about a calculation reference.
 */
using System;
using System.Windows.Forms;








namespace Infragistics.Win.CalcEngine
{
	public class UltraCalcReferenceEventArgs : EventArgs
	{
		private IUltraCalcReference reference;

		
		
		
		

		public UltraCalcReferenceEventArgs(IUltraCalcReference reference)
		{
			this.reference = reference;
		}

		
		
		

		public IUltraCalcReference Reference
		{
			get { return this.reference; }
		}
	}


}
