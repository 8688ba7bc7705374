namespace CynoDor.Gis.MapInfo64
{
    public partial class RibbonBuilder
    {
        #region Public properties

        /// <summary>
        /// Is called when a button click event occured.
        /// </summary>
        public delegate void CommandEventHandler(object sender, CommandEventArgs e);

        #endregion Public properties
    }
}
