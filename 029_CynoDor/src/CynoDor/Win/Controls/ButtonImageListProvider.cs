/*
 * Lazily creates one hidden ButtonImageListProvider per process and hands out its designer-loaded
 * image list, so every caller shares the same ImageList instance.
 */
using System.Runtime.CompilerServices;
using System.Windows.Forms;


namespace CynoDor.Win.Controls
{
	public partial class ButtonImageListProvider : UserControl
	{
		
		private static ButtonImageListProvider mButtonImageListProvider;
		        
		public static ImageList GetImageList()
		{
			if (mButtonImageListProvider == null)
			{
				mButtonImageListProvider = new ButtonImageListProvider();
			}
			return mButtonImageListProvider.imlButtonPics;
		}
	}
}
