// Stand-in for Infragistics.Shared (Infragistics NetAdvantage for WinForms): only the members the CynoDor parts use.
namespace Infragistics.Shared
{
    /// <summary>An item a user can select in a control (a grid row, a column header).</summary>
    public interface ISelectableItem
    {
        bool Selected { get; set; }
    }
}
