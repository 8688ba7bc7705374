/*
 * View model with no members of its own; it only passes the MapInfo Pro application to its base
 * class.
 */
using CynoDor.RibbonSDK.ViewModel;
using MapInfo.Types;

namespace CynoDor.AddIn.ViewModels
{
    public class DebugViewModel : ViewModelMain
    { 


        public DebugViewModel(IMapInfoPro mapInfoApplication) : base(mapInfoApplication)
        {
            
        }
    }
}
