/*
 * Wraps a yes/no outcome with an optional message, and in the generic form a payload of type T.
 * The static False and True factories only fix the flag and forward to the constructors, so both
 * routes give the same defaults.
 */
namespace CynoDor.Project.Contracts.DataTypes
{
    /// <summary>
    /// Helferklasse zur komfortablen Rückgabe von ja/nein-Werten mit optionalem Meldungstext
    /// </summary>
    public class BoolResult
    {
        public bool Result { get; set; }
        public string Message { get; set; }

        public BoolResult(bool result = false, string message = "")
        {
            Result    = result;
            Message = message;
        }

        public static BoolResult False(string message = "")
        {
            return new BoolResult(false, message);
        }

        public static BoolResult True(string message = "")
        {
            return new BoolResult(true, message);
        }
    }

    /// <summary>
    /// Helferklasse zur komfortablen Rückgabe von ja/nein-Werten mit optionalem Meldungstext
    /// </summary>
    public class BoolResult<T>
    {
        public bool Result { get; set; }
        public string Message { get; set; }
        public T Data { get; set; }

        /// <summary>
        /// Data defaults to default(T), so a result built without data carries null for reference
        /// types and the zero value for value types.
        /// </summary>
        public BoolResult(bool result = false, string message = "", T data = default(T))
        {
            Result = result;
            Message = message;
            Data = data;
        }

        public static BoolResult<T> False(string message = "", T data = default(T))
        {
            return new BoolResult<T>(false, message, data);
        }

        public static BoolResult<T> True(string message = "", T data = default(T))
        {
            return new BoolResult<T>(true, message, data);
        }
    }
}
