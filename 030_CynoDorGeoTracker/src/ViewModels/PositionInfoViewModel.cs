/*
 * Shows one Position as text: the Position constructor runs the parameterless one first to set the
 * window title, then LoadData formats each value with the culture from Globals.Info. Every
 * property is a string, and its setter raises a change notification only when the text really
 * changes. The constructor with no arguments leaves all fields null.
 */
using System;
using CynoDor.GeoTracker.Tracker;
using static CynoDor.GeoTracker.Types.Data;
using CynoDor.Project.Contracts.Annotations;

namespace CynoDor.GeoTracker.ViewModels
{
  internal sealed class PositionInfoViewModel : BaseWindowViewModel
  {
    private string longitude;
    private string latitude;
    private string altitude;
    private string horizontalAccuracy;
    private string verticalAccuracy;
    private string course;
    private string speed;
    private string time;

    [PublicAPI] public override int HelpId { get; }
    /// <summary>
    /// The setters compare ordinally, so assigning "12.5" twice raises one notification, while
    /// "12.5" then "12,5" raises two.
    /// </summary>
    [PublicAPI] public string Longitude { get { return longitude; } set { if (string.Equals(longitude, value, StringComparison.Ordinal)) return; longitude = value; OnPropertyChanged(nameof(Longitude)); } }
    [PublicAPI] public string Latitude { get { return latitude; } set { if (string.Equals(latitude, value, StringComparison.Ordinal)) return; latitude = value; OnPropertyChanged(nameof(Latitude)); } }
    [PublicAPI] public string Altitude { get { return altitude; } set { if (string.Equals(altitude, value, StringComparison.Ordinal)) return; altitude = value; OnPropertyChanged(nameof(Altitude)); } }
    [PublicAPI] public string HorizontalAccuracy { get { return horizontalAccuracy; } set { if (string.Equals(horizontalAccuracy, value, StringComparison.Ordinal)) return; horizontalAccuracy = value; OnPropertyChanged(nameof(HorizontalAccuracy)); } }
    [PublicAPI] public string VerticalAccuracy { get { return verticalAccuracy; } set { if (string.Equals(verticalAccuracy, value, StringComparison.Ordinal)) return; verticalAccuracy = value; OnPropertyChanged(nameof(VerticalAccuracy)); } }
    [PublicAPI] public string Course { get { return course; } set { if (string.Equals(course, value, StringComparison.Ordinal)) return; course = value; OnPropertyChanged(nameof(Course)); } }
    [PublicAPI] public string Speed { get { return speed; } set { if (string.Equals(speed, value, StringComparison.Ordinal)) return; speed = value; OnPropertyChanged(nameof(Speed)); } }
    [PublicAPI] public string Time { get { return time; } set { if (string.Equals(time, value, StringComparison.Ordinal)) return; time = value; OnPropertyChanged(nameof(Time)); } }

    public PositionInfoViewModel() => DisplayName = Globals.Info.GetResourceString(UiResourceKey.PositionInfoTitle, "");

    /// <summary>
    /// Chaining to this() makes DisplayName hold the title before any property is filled.
    /// </summary>
    public PositionInfoViewModel(Position position) : this() => LoadData(position);

    private void LoadData(Position position)
    {
      // Longitude, latitude, altitude and horizontal accuracy keep their text as formatted.
      var c = Globals.Info.CultureInfo;
      Longitude = position.Longitude.ToString(c);
      Latitude = position.Latitude.ToString(c);
      Altitude = position.Altitude.ToString(c);
      HorizontalAccuracy = position.HorizontalAccuracy.ToString(c);
      // Only the exact text "NaN" is replaced, so an unknown vertical accuracy, course or speed
      // shows as an empty field instead of that word.
      VerticalAccuracy = position.VerticalAccuracy.ToString(c).Replace("NaN", "");
      Course = position.Course.ToString(c).Replace("NaN", "");
      Speed = position.Speed.ToString(c).Replace("NaN", "");
      // The timestamp is turned into local time before formatting, so the shown time follows the
      // machine's time zone and the chosen culture's date pattern.
      Time = position.Timestamp.LocalDateTime.ToString(c);
    }
  }
}
