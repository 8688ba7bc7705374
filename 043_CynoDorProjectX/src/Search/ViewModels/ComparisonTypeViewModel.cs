using CynoDor.Project.Management.Shared.Types.Search;
using CynoDor.Project.ManagementData;

namespace CynoDor.ProjectX.Search.ViewModels
{
    /// <summary>
    /// An entry of the operator box: the comparison with its symbol and tool tip (ToolTip
    /// attribute of the enum member, e.g. "≥" / "größer oder gleich")
    /// </summary>
    public class ComparisonTypeViewModel
    {
        public ComparisonType Comparison { get; }

        public string Symbol { get; }

        public string ToolTip { get; }

        public ComparisonTypeViewModel(ComparisonType comparison)
        {
            Comparison = comparison;
            var attribute = (ToolTipAttribute)System.Attribute.GetCustomAttribute(typeof(ComparisonType).GetField(comparison.ToString()), typeof(ToolTipAttribute));
            Symbol = attribute?.Description ?? comparison.ToString();
            ToolTip = attribute?.ToolTip ?? Symbol;
        }

        public override bool Equals(object obj) => obj is ComparisonTypeViewModel other && other.Comparison == Comparison;

        public override int GetHashCode() => Comparison.GetHashCode();

        public override string ToString() => Symbol;
    }
}
