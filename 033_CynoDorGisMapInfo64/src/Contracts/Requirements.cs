/*
 * Holds six control requirement values, five enum values plus a table name, and fills them in one
 * of three ways: copied from another instance, read from the Requires* members of a main.Control,
 * or set to None with an empty table name.
 */
using main = CynoDor.Gis.MapInfo64.Serializer;

namespace CynoDor.Gis.MapInfo64.Contracts
{
    public class Requirements
    {
        /// <summary>
        /// Copies each value one by one; a null argument throws NullReferenceException on the first
        /// read.
        /// </summary>
        public Requirements(Requirements req)
        {
            Selection    = req.Selection;
            Editable     = req.Editable;
            ReadOnly     = req.ReadOnly;
            Mappable     = req.Mappable;
            Table        = req.Table;
            FrontWindow  = req.FrontWindow;
        }

        public Requirements(main.Control ctrl)
        {
            Selection    = ctrl.RequiresSelection;
            Editable     = ctrl.RequiresEditable;
            ReadOnly     = ctrl.RequiresReadOnly;
            Mappable     = ctrl.RequiresMappable;
            Table        = ctrl.RequiresTable;
            FrontWindow  = ctrl.RequiresFrontWindow;
        }

        /// <summary>
        /// The default table is string.Empty, not null, so a fresh instance never holds a null
        /// Table.
        /// </summary>
        public Requirements()
        {
            Selection   = main.Control.BoolEnum.None;
            Editable    = main.Control.BoolEnum.None;
            ReadOnly    = main.Control.BoolEnum.None;
            Mappable    = main.Control.BoolEnum.None;
            Table       = string.Empty;
            FrontWindow = main.Control.FrontWindowEnum.None;
        }

        public main.Control.BoolEnum Selection   { get; set; }
        
        public main.Control.BoolEnum Editable    { get; set; }

        public main.Control.BoolEnum ReadOnly    { get; set; }

        public main.Control.BoolEnum Mappable    { get; set; }

        public string                Table       { get; set; }

        public main.Control.FrontWindowEnum FrontWindow  { get; set; }
    }
}
