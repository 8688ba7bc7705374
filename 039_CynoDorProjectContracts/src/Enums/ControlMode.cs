/*
 * Two control modes, Full and Light, with German display descriptions.
 */
using System.ComponentModel;

namespace CynoDor.Project.Contracts.Enums
{
    public enum ControlMode
    {
        [Description("Voll")]
        Full = 0,
        [Description("Klein")]
        Light = 1
    }
}
