/*
 * Abstract base for the MapInfo wrapper objects. It holds a name and the shared MapInfoGis
 * instance, and it forwards every Eval and Exec call to that instance. Subclasses therefore
 * inherit its error handling, where a failed evaluation returns the given default.
 */
namespace CynoDor.Gis.MapInfo64
{
    public abstract class BaseInfo
    {
        protected BaseInfo(string name, MapInfoGis mapInfoGis)
        {
            Name = name;
            MapInfoGis = mapInfoGis;
        }

        protected MapInfoGis MapInfoGis { get; set; }

        public string Name { get; set; }

        internal string Eval(string command, string defaultValue = null) => MapInfoGis.Eval(command, defaultValue);

        internal int EvalInt(string command, int defaultValue = 0) => MapInfoGis.EvalInt(command, defaultValue);

        internal double EvalDouble(string command, double defaultValue = 0) => MapInfoGis.EvalDouble(command, defaultValue);

        internal bool EvalBool(string command, bool defaultValue = false) => MapInfoGis.EvalBool(command, defaultValue);

        /// <summary>
        /// echo is passed to MapInfoGis.Exec as its throwException flag, so with the default of
        /// false any failure is only written to the console.
        /// </summary>
        internal void Exec(string command, bool echo = false) => MapInfoGis.Exec(command, echo);
    }
}
