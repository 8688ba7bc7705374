// Stand-in for the GPS receiver (the machine's location service) behind the add-in: no device is read here. It
// reports the positions a caller feeds it with Locater.Report (a test, or a program reading a log of positions) and
// never makes one up; without a fed position it has no fix and answers Position.Unknown.
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using CynoDor.GeoTracker.Tracker;

namespace CynoDor.GeoTracker.Types
{
    /// <summary>
    /// Position source of the tracker: the current position on request, and PositionChanged while listening, each time
    /// the position moved by at least the movement threshold (metres) since the last reported one.
    /// </summary>
    public class Locater
    {
        private static readonly object Sync = new object();
        private static readonly List<Locater> Listeners = new List<Locater>();
        private static Position _current;
        private static TaskCompletionSource<Position> _next = new TaskCompletionSource<Position>();

        private double _movementThreshold;
        private Position _lastReported;

        public event EventHandler<PositionEventArgs> PositionChanged;

        public bool IsListening { get; private set; }

        /// <summary>A receiver is there once it has delivered a position.</summary>
        public bool IsGeolocationAvailable => _current != null;

        public bool IsGeolocationEnabled => true;

        /// <summary>
        /// The receiver delivers a position: it becomes the current one and goes to every listening Locater.
        /// </summary>
        public static void Report(Position position)
        {
            TaskCompletionSource<Position> next;
            Locater[] listeners;
            lock (Sync)
            {
                _current = position;
                next = _next;
                _next = new TaskCompletionSource<Position>();
                listeners = Listeners.ToArray();
            }
            next.TrySetResult(position);
            foreach (var locater in listeners)
                locater.OnReported(position);
        }

        /// <summary>
        /// The current position; without one, the next the receiver delivers within the timeout, else Position.Unknown.
        /// Without includeHeading the course is left out.
        /// </summary>
        public async Task<Position> GetPositionAsync(TimeSpan timeout, bool includeHeading)
        {
            Task<Position> next;
            lock (Sync)
                next = _current != null ? Task.FromResult(_current) : _next.Task;
            var position = await Task.WhenAny(next, Task.Delay(timeout)).ConfigureAwait(false) == next ? next.Result : Position.Unknown;
            return includeHeading || position.IsUnknown ? position
                : new Position(position.Longitude, position.Latitude, position.Timestamp, position.Altitude, position.HorizontalAccuracy, position.VerticalAccuracy, double.NaN, position.Speed);
        }

        public Task StartListeningAsync(double movementThreshold)
        {
            lock (Sync)
            {
                _movementThreshold = movementThreshold;
                _lastReported = null;
                if (!Listeners.Contains(this)) Listeners.Add(this);
                IsListening = true;
            }
            return Task.CompletedTask;
        }

        public Task StopListeningAsync()
        {
            lock (Sync)
            {
                Listeners.Remove(this);
                IsListening = false;
            }
            return Task.CompletedTask;
        }

        private void OnReported(Position position)
        {
            if (position.IsUnknown) return;
            if (_lastReported != null && _lastReported.GetDistanceTo(position) < _movementThreshold) return;
            _lastReported = position;
            PositionChanged?.Invoke(this, new PositionEventArgs(position));
        }
    }
}
