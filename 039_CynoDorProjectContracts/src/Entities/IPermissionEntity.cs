using CynoDor.Project.Contracts.Enums;

namespace CynoDor.Project.Contracts.Entities
{
    /// <summary>
    ///     Interface für alle Rechte-Entities
    /// </summary>
    public interface IPermissionEntity
    {
        /// <summary>
        ///     Name der Gruppe
        /// </summary>
        string Name { get; }

        /// <summary>
        ///     Rechte der Gruppe
        /// </summary>
        AccessRightType Permission { get; set; }
    }
}
