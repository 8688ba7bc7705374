// Stand-in for Caliburn.Micro's ActionExecutionContext (WPF): the event that started an action.
namespace Caliburn.Micro
{
    public class ActionExecutionContext
    {
        public object EventArgs { get; set; }
    }
}
