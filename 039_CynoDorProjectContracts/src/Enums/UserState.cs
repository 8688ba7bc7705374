/*
 * Values are set to 2 and 3, so default(UserState), which is 0, is no named member.
 */
namespace CynoDor.Project.Contracts.Enums
{
    public enum UserState
    {
        Sachbearbeiter = 2,
        Auskunft = 3
    }
}
