// The Visual Basic "My" objects these files were translated with (My.MyProject.Application.Info): the
// application's assembly information, as the Visual Basic runtime gives it.
namespace CynoDor.My
{
    internal static class MyProject
    {
        internal static Microsoft.VisualBasic.ApplicationServices.ApplicationBase Application { get; } = new Microsoft.VisualBasic.ApplicationServices.ApplicationBase();
    }
}

namespace CynoDor.Win.My
{
    internal static class MyProject
    {
        internal static Microsoft.VisualBasic.ApplicationServices.ApplicationBase Application => CynoDor.My.MyProject.Application;
    }
}
