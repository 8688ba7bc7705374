/*
 * Holds the six requirement settings of a ribbon control. An instance can be copied from a
 * Control's Requires... properties, cloned from another Requirements, or built with defaults.
 */
using CynoDor.Gis.MapInfo64.Serializer;

namespace CynoDor.Gis.MapInfo64
{
    public class Requirements
    {
        /// <summary>
        /// Copy-Ctor
        /// </summary>
        /// <param name="req"></param>
        public Requirements(Requirements req)
        {
            // Copies each value across; req must not be null.
            Selection = req.Selection;
            Editable = req.Editable;
            ReadOnly = req.ReadOnly;
            Mappable = req.Mappable;
            Table = req.Table;
            FrontWindow = req.FrontWindow;
        }
        
        /// <summary>
        /// used fot the requirement-coding
        /// </summary>
        /// <param name="ctrl"></param>
        public Requirements(Control ctrl)
        {
            // Each property takes the Control property of the matching Requires... name.
            Selection = ctrl.RequiresSelection;
            Editable = ctrl.RequiresEditable;
            ReadOnly = ctrl.RequiresReadOnly;
            Mappable = ctrl.RequiresMappable;
            Table = ctrl.RequiresTable;
            FrontWindow = ctrl.RequiresFrontWindow;
        }
        /// <summary>
        /// default class implementation
        /// should not be used casually
        /// </summary>
        public Requirements()
        {
            // Every flag defaults to BoolEnum.None, Table to "" rather than null, and FrontWindow
            // to FrontWindowEnum.None.
            Selection = Control.BoolEnum.None;
            Editable = Control.BoolEnum.None;
            ReadOnly = Control.BoolEnum.None;
            Mappable = Control.BoolEnum.None;
            Table = string.Empty;
            FrontWindow = Control.FrontWindowEnum.None;
        }
    
        public Control.BoolEnum Selection { get; set; }
        public Control.BoolEnum Editable { get; set; }
        public Control.BoolEnum ReadOnly { get; set; }
        public Control.BoolEnum Mappable { get; set; }
        public string Table { get; set; }
        public Control.FrontWindowEnum FrontWindow { get; set; }
    }


}
