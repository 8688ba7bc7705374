using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Windows.Forms;
using CynoDor.Extensions.TypeExtensions;

namespace CynoDor.Shared.Tools
{
	/// <summary>
	/// Besser zu Verwenden ist System.Diagnostics.StopWatch
	/// Das Beispiel zeigt die Verwendung des Biblioteksobjekts
	/// zum Messen von Zeitintervallen
	/// </summary>
	/// <example>
	/// StopWatch = new StopWatch();
    /// StopWatch.Start();
    /// StopWatch.Add("Reading Baudat")
    /// StopWatch.Stop();
    /// MessageBox.ShowWarning(StopWatch.ToString())
	/// </example>
	public class StopWatch
	{
		private Stopwatch MyStopwatch { get; } = new Stopwatch();
		private List<string> Messages { get; } = new List<string>();
		public TimeSpan Elapsed => MyStopwatch.Elapsed;

		public void Reset()
		{
			// Only the timer is reset; earlier messages stay in the log.
			MyStopwatch.Reset();
		}

		public void Start()
		{
			MyStopwatch.Start();
			// Start and Stop log the time of day, while Add logs the elapsed measured time, so the
			// log mixes two kinds of value.
			Messages.Add(DateTime.Now.ToShortTimeString().Highlight() + " Start");
		}

		public void Add(string message)
		{
			Messages.Add(MyStopwatch.Elapsed.ToString().Highlight() + " " + message);
		}

		public void Stop()
		{
			MyStopwatch.Stop();
			Messages.Add(DateTime.Now.ToShortTimeString().Highlight() + " Stop");
		}


		public override string ToString()
		{
			// Writes one log entry per line.
			return Messages.Join(Environment.NewLine);
		}


		public string ToShortString()
		{
			return Messages.Join(";");
		}
	}
}
