using System;

namespace CynoDor.GeoTracker.Tracker
{
    /// <summary>
    /// One position of the GPS receiver in WGS 84 (EPSG:4326). Values the receiver does not deliver are NaN.
    /// The property names are the column names of the tracking and recording tables (see <see cref="Types.Data.GetTableInfo"/>).
    /// </summary>
    public class Position
    {
        /// <summary>
        /// A position without coordinates: the receiver has no fix.
        /// </summary>
        public static Position Unknown => new Position(double.NaN, double.NaN, DateTimeOffset.MinValue);

        public Position(double longitude, double latitude, DateTimeOffset timestamp, double altitude = double.NaN,
            double horizontalAccuracy = double.NaN, double verticalAccuracy = double.NaN, double course = double.NaN, double speed = double.NaN)
        {
            Longitude = longitude;
            Latitude = latitude;
            Timestamp = timestamp;
            Altitude = altitude;
            HorizontalAccuracy = horizontalAccuracy;
            VerticalAccuracy = verticalAccuracy;
            Course = course;
            Speed = speed;
        }

        public double Longitude { get; }
        public double Latitude { get; }
        public double Altitude { get; }
        /// <summary>Accuracy of longitude/latitude in metres.</summary>
        public double HorizontalAccuracy { get; }
        /// <summary>Accuracy of the altitude in metres.</summary>
        public double VerticalAccuracy { get; }
        /// <summary>Heading in degrees from north.</summary>
        public double Course { get; }
        /// <summary>Speed in metres per second.</summary>
        public double Speed { get; }
        public DateTimeOffset Timestamp { get; }

        public bool IsUnknown => double.IsNaN(Longitude) || double.IsNaN(Latitude);

        /// <summary>
        /// Distance to another position in metres (great circle on a sphere of the earth's mean radius).
        /// </summary>
        public double GetDistanceTo(Position other)
        {
            const double rad = Math.PI / 180;
            var dLat = (other.Latitude - Latitude) * rad;
            var dLon = (other.Longitude - Longitude) * rad;
            var a = Math.Pow(Math.Sin(dLat / 2), 2) + Math.Cos(Latitude * rad) * Math.Cos(other.Latitude * rad) * Math.Pow(Math.Sin(dLon / 2), 2);
            return 6371000 * 2 * Math.Atan2(Math.Sqrt(a), Math.Sqrt(1 - a));
        }
    }

    public class PositionEventArgs : EventArgs
    {
        public PositionEventArgs(Position position)
        {
            Position = position;
        }

        public Position Position { get; }
    }
}
