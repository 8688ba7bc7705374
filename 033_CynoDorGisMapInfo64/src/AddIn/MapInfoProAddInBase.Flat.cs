namespace CynoDor.Gis.MapInfo64
{
    /// <summary>
    /// The add-in base under the flat name of the older SDK copies (018/038), which 022 still uses; it is
    /// AddIn.MapInfoProAddInBase.
    /// </summary>
    public class MapInfoProAddInBase : AddIn.MapInfoProAddInBase
    {
    }
}
