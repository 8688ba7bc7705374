using CynoDor.Gis.MapInfo64.Serializer;


namespace CynoDor.Gis.MapInfo64
{
    /// <summary>
    /// Preconditions a command button places on the active map state. Each dimension is a
    /// Control.BoolEnum, a table name or a front window.
    /// </summary>
    public class Requirements
    {
        #region Constructors
        /// <summary>
        /// Copies every value from req, which must not be null.
        /// </summary>
        public Requirements(Requirements req)
        {
            Selection = req.Selection;
            Editable = req.Editable;
            ReadOnly = req.ReadOnly;
            Mappable = req.Mappable;
            Table = req.Table;
            FrontWindow = req.FrontWindow;
        }

        /// <summary>
        /// Takes the values from the control's Requires* members, so later changes to ctrl are not
        /// reflected.
        /// </summary>
        public Requirements(Control ctrl)
        {
            Selection = ctrl.RequiresSelection;
            Editable = ctrl.RequiresEditable;
            ReadOnly = ctrl.RequiresReadOnly;
            Mappable = ctrl.RequiresMappable;
            Table = ctrl.RequiresTable;
            FrontWindow = ctrl.RequiresFrontWindow;
        }

        /// <summary>
        /// Default with every flag None and FrontWindow None. Table is an empty string rather than
        /// null.
        /// </summary>
        public Requirements()
        {
            Selection = Control.BoolEnum.None;
            Editable = Control.BoolEnum.None;
            ReadOnly = Control.BoolEnum.None;
            Mappable = Control.BoolEnum.None;
            Table = string.Empty;
            FrontWindow = Control.FrontWindowEnum.None;
        }
        #endregion

        #region Properties
        /// <summary>
        /// Mapinfo Pro: funktioniert nur mit Kommando-Schaltflächen, die eine Selektion in der aktiven Karte benötigen.
        /// </summary>
        public Control.BoolEnum Selection { get; set; }
        /// <summary>
        /// Mapinfo Pro: funktioniert nur mit Kommando-Schaltflächen, die eine editierbare Tabelle in der aktiven Karte benötigen.
        /// </summary>
        public Control.BoolEnum Editable { get; set; }
        /// <summary>
        /// Mapinfo Pro: funktioniert nur mit Kommando-Schaltflächen, die eine Tabelle in der aktiven Karte benötigen, für die SETREADWRITE OFF eingestellt ist.
        /// </summary>         
        public Control.BoolEnum ReadOnly { get; set; }
        /// <summary>
        /// Mapinfo Pro: funktioniert nur mit Kommando-Schaltflächen, die eine kartenfähige Tabelle in der aktiven Karte benötigen.
        /// </summary>
        public Control.BoolEnum Mappable { get; set; }
        /// <summary>
        /// Mapinfo Pro: funktioniert nur mit Kommando-Schaltflächen, die eine Tabelle in der aktiven Karte benötigen.
        /// </summary>
        public string Table { get; set; }
        /// <summary>
        /// Mapinfo Pro: funktioniert nur mit Kommando-Schaltflächen, die das angegebene Fenster in den Vordergrund bringen.
        /// </summary>
        public Control.FrontWindowEnum FrontWindow { get; set; }
        #endregion
    }
}
