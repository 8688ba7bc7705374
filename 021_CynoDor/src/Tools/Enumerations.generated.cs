/*
 * Declares AppInfoType, a five-member enum whose first member, Unknown, is its zero value.
 */
namespace CynoDor.Tools
{
    public enum AppInfoType
    {
        Unknown,
        Project,
        City,
        InternetCity,
        Management,
    }
}
