/*
 * Measures the span between two dates as counts of calendar units, from millennia down to
 * milliseconds, and can also build such a span from given unit counts. The main constructor first
 * rounds both dates up to the chosen detail and sets Type from their order. It then walks back
 * from LaterDate to EarlierDate, peeling off the largest whole units first, so each count is what
 * the larger units left over. The CreateDifferential factories turn unit counts into a second date
 * by shifting a starting date, then pass both dates to that constructor, so the counts read back
 * are recomputed rather than copied. ToString joins the nonzero counts into an English phrase.
 */
using System;
using System.Linq;
using Microsoft.VisualBasic;

/// <summary>
/// This class represents the difference between two dates. You can pass all the values for each element of time or a simple DateTime object.
/// </summary>
/// <remarks>
/// The logic for this class is this: If the first date is smaller or earlier than the second date, the date differential is considered to be "Ascending."
/// If the first date is larger or later than the second date, the date differential is considered to be "Descending."
/// If the first date is equal to the second date, the date differential is considered to be "Equal."
/// Therefore, the assignment of the variables (as well as the order of creation) determines which element the operations will use. For example, pregnancy will normally
/// use "Descending" (i.e. subtract some amount of weeks from the current date to determine when the conception was). A driver's license would normally use
/// "Ascending" (i.e. add some amount of years to the current date to determine when the driver's license should expire). Please be smart about how you use this behavior.
/// </remarks>
public class DateDifferential
{

	#region Declarations
	/// <summary>
	/// Set by the constructor from the order of the two dates passed in; Equal means every
	/// component down to the millisecond matches after rounding.
	/// </summary>
	public enum DateDifferentialType
	{
		Ascending = 0,
		Descending = 1,
		Equal = 2
	}
	/// <summary>
	/// Ordered coarsest to finest, and the constructor compares these by numeric value: a detail
	/// rounds away every unit finer than itself and enables the Hours, Minutes, Seconds and
	/// Milliseconds counts only up to itself, so Hours rounds away minutes and finer and counts
	/// hours only.
	/// </summary>
	public enum DetailType
	{
		Days = 0,
		Hours = 1,
		Minutes = 2,
		Seconds = 3,
		Milliseconds = 4
	}
	private DateDifferentialType _Type;
	private DetailType _AmountOfDetail;
	/// <summary>
	/// Each count stays null when the constructor skipped its unit (flag off, detail too coarse,
	/// span below that unit's threshold, or dates Equal); ToString leaves out both null and zero
	/// counts.
	/// </summary>
	private int? _Millennia;
	private int? _Centuries;
	private int? _Decades;
	private int? _Years;
	private int? _Months;
	private int? _Weeks;
	private int? _Days;
	private int? _Hours;
	private int? _Minutes;
	private int? _Seconds;
	private int? _Milliseconds;
	/// <summary>
	/// Gap of LaterDate minus EarlierDate after rounding; left at its default zero when the dates
	/// are Equal.
	/// </summary>
	private TimeSpan _Difference;
	/// <summary>
	/// Both dates hold the rounded values, not those passed in; when the two are Equal, EarlierDate
	/// takes the first date.
	/// </summary>
	private DateTime _EarlierDate;
	private DateTime _LaterDate;

	#region Properties
	#region Primary Properties
	/// <summary>
	/// The setters only store values; assigning Type, a count or a date does not recompute any
	/// other member.
	/// </summary>
	public DateDifferentialType Type {
		get { return _Type; }
		set { _Type = value; }
	}
	public DetailType AmountOfDetail {
		get { return _AmountOfDetail; }
		set { _AmountOfDetail = value; }
	}
	public int? Millennia {
		get { return _Millennia; }
		set { _Millennia = value; }
	}
	public int? Centuries {
		get { return _Centuries; }
		set { _Centuries = value; }
	}
	public int? Decades {
		get { return _Decades; }
		set { _Decades = value; }
	}
	public int? Years {
		get { return _Years; }
		set { _Years = value; }
	}
	public int? Months {
		get { return _Months; }
		set { _Months = value; }
	}
	public int? Weeks {
		get { return _Weeks; }
		set { _Weeks = value; }
	}
	public int? Days {
		get { return _Days; }
		set { _Days = value; }
	}
	public int? Hours {
		get { return _Hours; }
		set { _Hours = value; }
	}
	public int? Minutes {
		get { return _Minutes; }
		set { _Minutes = value; }
	}
	public int? Seconds {
		get { return _Seconds; }
		set { _Seconds = value; }
	}
	public int? Milliseconds {
		get { return _Milliseconds; }
		set { _Milliseconds = value; }
	}
	public TimeSpan Difference {
		get { return _Difference; }
		set { _Difference = value; }
	}
	public DateTime EarlierDate {
		get { return _EarlierDate; }
		set { _EarlierDate = value; }
	}
	public DateTime LaterDate {
		get { return _LaterDate; }
		set { _LaterDate = value; }
	}
	#endregion Primary Properties
	#endregion
	#endregion

	/// <summary>
	/// The given date is the first date and the current time the second, so a past date yields
	/// Ascending and a future one Descending.
	/// </summary>
	public DateDifferential(DateTime date) : this(date, DateTime.Now)
	{
	}
	public DateDifferential(DateTime date, DetailType detail) : this(date, DateTime.Now, detail)
	{
	}
	public DateDifferential(DateTime firstDate, DateTime secondDate) : this(firstDate, secondDate, DetailType.Milliseconds)
	{
	}
	/// <summary>
	/// Enables every calendar unit; the detail still decides which time-of-day units are counted.
	/// </summary>
	public DateDifferential(DateTime firstDate, DateTime secondDate, DetailType detail) : this(firstDate, secondDate, true, true, true, true, true, true, true, detail)
	{
	}
	/// <summary>
	/// The seven flags turn off single calendar units, and a skipped unit's share falls through to
	/// the next enabled smaller unit: with calculateWeeks false a 10-day span gives Days 10 instead
	/// of one week and 3 days.
	/// </summary>
	public DateDifferential(DateTime firstDate, DateTime secondDate, bool calculateMillennia, bool calculateCenturies, bool calculateDecades, bool calculateYears, bool calculateMonths, bool calculateWeeks, bool calculateDays, DetailType detail)
	{
		AmountOfDetail = detail;
		// Rounding cascades upward: when either date has a nonzero part finer than the detail,
		// each drops that part and both advance by one of the next larger unit, even a date whose
		// part was already zero. Example with detail Days: 10:15:30.250 becomes 10:15:31, then
		// 10:16, then 11:00, then midnight of the next day.
		if (detail.CompareTo(DetailType.Milliseconds) < 0) {
			if (firstDate.Millisecond > 0 || secondDate.Millisecond > 0) {
				firstDate = firstDate.AddMilliseconds(0 - firstDate.Millisecond);
				secondDate = secondDate.AddMilliseconds(0 - secondDate.Millisecond);
				firstDate = firstDate.AddSeconds(1);
				secondDate = secondDate.AddSeconds(1);
			}
		}
		if (detail.CompareTo(DetailType.Seconds) < 0) {
			if (firstDate.Second > 0 || secondDate.Second > 0) {
				firstDate = firstDate.AddSeconds(0 - firstDate.Second);
				secondDate = secondDate.AddSeconds(0 - secondDate.Second);
				firstDate = firstDate.AddMinutes(1);
				secondDate = secondDate.AddMinutes(1);
			}
		}
		if (detail.CompareTo(DetailType.Minutes) < 0) {
			if (firstDate.Minute > 0 || secondDate.Minute > 0) {
				firstDate = firstDate.AddMinutes(0 - firstDate.Minute);
				secondDate = secondDate.AddMinutes(0 - secondDate.Minute);
				firstDate = firstDate.AddHours(1);
				secondDate = secondDate.AddHours(1);
			}
		}
		if (detail.CompareTo(DetailType.Hours) < 0) {
			if (firstDate.Hour > 0 || secondDate.Hour > 0) {
				firstDate = firstDate.AddHours(0 - firstDate.Hour);
				secondDate = secondDate.AddHours(0 - secondDate.Hour);
				firstDate = firstDate.AddDays(1);
				secondDate = secondDate.AddDays(1);
			}
		}

		// Equality is judged component by component down to the millisecond, so ticks finer than a
		// millisecond do not stop two dates counting as Equal.
		if ((firstDate.Year == secondDate.Year) && (firstDate.Month == secondDate.Month) && (firstDate.Day == secondDate.Day) && (firstDate.Hour == secondDate.Hour) && (firstDate.Minute == secondDate.Minute) && (firstDate.Second == secondDate.Second) && (firstDate.Millisecond == secondDate.Millisecond))
			Type = DateDifferentialType.Equal;
		else if (DateTime.Compare(firstDate, secondDate) > 0)
			Type = DateDifferentialType.Descending;
		else
			Type = DateDifferentialType.Ascending;

		// Both lines use the same comparison, so each date lands on exactly one side.
		EarlierDate = (DateTime.Compare(firstDate, secondDate) > 0) ? secondDate : firstDate;
		LaterDate = (DateTime.Compare(firstDate, secondDate) > 0) ? firstDate : secondDate;

		if (Type != DateDifferentialType.Equal) {
			Difference = LaterDate.Subtract(EarlierDate);

			// This cursor starts at LaterDate and only moves back; each unit block below starts
			// where the previous one stopped.
			DateTime difference = LaterDate;
			// The block runs only once the gap reaches this many days; below it Millennia stays
			// null and the whole span passes on to Centuries.
			if (Difference.TotalDays >= 365249)
			{
				if (calculateMillennia)
				{
					Millennia = 0;
					// Steps back until the cursor passes EarlierDate, then undoes the last step
					// and subtracts one, leaving the count of whole units that fit. Example: from
					// 2500 years after EarlierDate the loop runs three times and ends 500 years
					// before it; the fix-up leaves Millennia 2 with the cursor 500 years after
					// EarlierDate.
					while (difference.CompareTo(EarlierDate) >= 0)
					{
						Millennia = Millennia + 1;
						difference = difference.AddYears(-1000);
					}
					difference = difference.AddYears(1000);
					Millennia = Millennia - 1;
				}
			}
			// Same loop for centuries; when the millennia block did not run, the full span is
			// still on the cursor here.
			if (Difference.TotalDays >= 36524)
			{
				if (calculateCenturies)
				{
					Centuries = 0;
					while (difference.CompareTo(EarlierDate) >= 0)
					{
						Centuries = Centuries + 1;
						difference = difference.AddYears(-100);
					}
					difference = difference.AddYears(100);
					Centuries = Centuries - 1;
				}
			}
			if (Difference.TotalDays >= 3653)
			{
				if (calculateDecades)
				{
					Decades = 0;
					while (difference.CompareTo(EarlierDate) >= 0)
					{
						Decades = Decades + 1;
						difference = difference.AddYears(-10);
					}
					difference = difference.AddYears(10);
					Decades = Decades - 1;
				}
			}
			if (Difference.TotalDays >= 365)
			{
				if (calculateYears)
				{
					// Example with detail Days, EarlierDate 2020-01-01 and LaterDate 2021-03-10:
					// this block gives Years 1 and moves the cursor to 2020-03-10, then Months 2
					// (cursor 2020-01-10), Weeks 1 (cursor 2020-01-03) and Days 2, while
					// Millennia, Centuries and Decades stay null.
					Years = 0;
					while (difference.CompareTo(EarlierDate) >= 0)
					{
						Years = Years + 1;
						difference = difference.AddYears(-1);
					}
					difference = difference.AddYears(1);
					Years = Years - 1;
				}
			}
			// Months, Weeks and Days have no threshold, so when enabled they are set, possibly to
			// zero, for any non-Equal pair. AddMonths clamps to the end of a shorter month, so
			// stepping back one month from March 31 lands on the last day of February.
			if (calculateMonths)
			{
				Months = 0;
				while (difference.CompareTo(EarlierDate) >= 0)
				{
					Months = Months + 1;
					difference = difference.AddMonths(-1);
				}
				difference = difference.AddMonths(1);
				Months = Months - 1;
			}
			if (calculateWeeks)
			{
				Weeks = 0;
				while (difference.CompareTo(EarlierDate) >= 0)
				{
					Weeks = Weeks + 1;
					difference = difference.AddDays(-7);
				}
				difference = difference.AddDays(7);
				Weeks = Weeks - 1;
			}
			if (calculateDays)
			{
				Days = 0;
				while (difference.CompareTo(EarlierDate) >= 0)
				{
					Days = Days + 1;
					difference = difference.AddDays(-1);
				}
				difference = difference.AddDays(1);
				Days = Days - 1;
			}
			// Hours is counted only when the detail is Hours or finer, whatever the flags say;
			// otherwise it stays null.
			if (detail.CompareTo(DetailType.Hours) >= 0)
			{
				Hours = 0;
				while (difference.CompareTo(EarlierDate) >= 0)
				{
					Hours = Hours + 1;
					difference = difference.AddHours(-1);
				}
				difference = difference.AddHours(1);
				Hours = Hours - 1;
			}
			if (detail.CompareTo(DetailType.Minutes) >= 0)
			{
				Minutes = 0;
				while (difference.CompareTo(EarlierDate) >= 0)
				{
					Minutes = Minutes + 1;
					difference = difference.AddMinutes(-1);
				}
				difference = difference.AddMinutes(1);
				Minutes = Minutes - 1;

			}
			if (detail.CompareTo(DetailType.Seconds) >= 0)
			{
				Seconds = 0;
				while (difference.CompareTo(EarlierDate) >= 0)
				{
					Seconds = Seconds + 1;
					difference = difference.AddSeconds(-1);
				}
				difference = difference.AddSeconds(1);
				Seconds = Seconds - 1;
			}
			// At Milliseconds detail no rounding took place, so ticks finer than a millisecond
			// stay on the cursor and are not counted.
			if (detail.CompareTo(DetailType.Milliseconds) >= 0)
			{
				Milliseconds = 0;
				while (difference.CompareTo(EarlierDate) >= 0)
				{
					Milliseconds = Milliseconds + 1;
					difference = difference.AddMilliseconds(-1);
				}
				difference = difference.AddMilliseconds(1);
				Milliseconds = Milliseconds - 1;
			}
		}
	}

	/// <summary>
	/// Builds a comma-separated list of the nonzero counts, largest unit first, with singular or
	/// plural names; an Equal differential, or one whose counts are all zero or null, gives an
	/// empty string.
	/// </summary>
	public override string ToString()
	{
		string retString = "";

		if (Millennia != null) {
			if (Millennia > 0) {
				retString = retString + Millennia + " Millenni" + ((Millennia > 1)?"a":"um");
			}
		}
		if (Centuries != null) {
			if (Centuries > 0) {
				retString = retString + ((string.Compare(retString, "") != 0)?", ":"") + Centuries + " Centur" + ((Centuries > 1)?"ies":"y");
			}
		}
		if (Decades != null) {
			if (Decades > 0) {
				retString = retString + ((string.Compare(retString, "") != 0)?", ":"") + Decades + " Decade" + ((Decades > 1)?"s":"");
			}
		}
		if (Years != null) {
			if (Years > 0) {
				retString = retString + ((string.Compare(retString, "") != 0)?", ":"") + Years + " year" + ((Years > 1)?"s":"");
			}
		}
		if (Months != null) {
			if (Months > 0) {
				retString = retString + ((string.Compare(retString, "") != 0)?", ":"") + Months + " month" + ((Months > 1)?"s":"");
			}
		}
		if (Weeks != null) {
			if (Weeks > 0) {
				retString = retString + ((string.Compare(retString, "") != 0)?", ":"") + Weeks + " week" + ((Weeks > 1)?"s":"");
			}
		}
		if (Days != null) {
			if (Days > 0) {
				retString = retString + ((string.Compare(retString, "") != 0)?", ":"") + Days + " day" + ((Days > 1)?"s":"");
			}
		}
		if (Hours != null) {
			if (Hours > 0) {
				retString = retString + ((string.Compare(retString, "") != 0)?", ":"") + Hours + " Hour" + ((Hours > 1)?"s":"");
			}
		}
		if (Minutes != null) {
			if (Minutes > 0) {
				retString = retString + ((string.Compare(retString, "") != 0)?", ":"") + Minutes + " Minute" + ((Minutes > 1)?"s":"");
			}
		}
		if (Seconds != null) {
			if (Seconds > 0) {
				retString = retString + ((string.Compare(retString, "") != 0)?", ":"") + Seconds + " Second" + ((Seconds > 1)?"s":"");
			}
		}
		if (Milliseconds != null) {
			if (Milliseconds > 0) {
				retString = retString + ((string.Compare(retString, "") != 0)?", ":"") + Milliseconds + " Millisecond" + ((Milliseconds > 1)?"s":"");
			}
		}
		// Rewrites the last item with "and": with two items the comma is replaced too, giving "1
		// year and 3 days"; with three or more only the text after the last comma changes, giving
		// "1 year, 2 months, and 3 days".
		string[] ret = retString.Split(',');
		if (ret.Length > 1)
			retString = retString.Replace((((ret.Length == 2)?",":"") + ret[ret.Length - 1]), " and" + ret[ret.Length - 1]);

        return retString;
    }

	/// <summary>
	/// Uses the current time as the starting point.
	/// </summary>
	public static DateDifferential CreateDifferential(DateTime minDateDiff, DateDifferentialType differentialType)
	{
		return CreateDifferential(minDateDiff, DateTime.Now, differentialType);
	}
	/// <summary>
	/// Reads minDateDiff as a duration measured from DateTime.MinValue, taking each calendar
	/// component less its value at that origin. Example: 0003-02-05 10:00 gives years 2, months 1,
	/// days 4 and hours 10, with millennia, centuries, decades and weeks left at zero.
	/// </summary>
	public static DateDifferential CreateDifferential(DateTime minDateDiff, DateTime startingDate, DateDifferentialType differentialType)
	{
		int millennia = 0;
		int centuries = 0;
		int decades = 0;
		int years = minDateDiff.Year - DateTime.MinValue.Year;
		int months = minDateDiff.Month - DateTime.MinValue.Month;
		int weeks = 0;
		int days = minDateDiff.Day - DateTime.MinValue.Day;
		int hours = minDateDiff.Hour - DateTime.MinValue.Hour;
		int minutes = minDateDiff.Minute - DateTime.MinValue.Minute;
		int seconds = minDateDiff.Second - DateTime.MinValue.Second;
		int milliseconds = minDateDiff.Millisecond - DateTime.MinValue.Millisecond;

		// Milliseconds detail keeps the constructor from rounding away any part of minDateDiff.
		return CreateDifferential(millennia, centuries, decades, years, months, weeks, days, hours, minutes, seconds, milliseconds, differentialType, DetailType.Milliseconds, startingDate);
	}

	public static DateDifferential CreateDifferential(int millennia, int centuries, int decades, int years, int months, int weeks, int days, int hours, int minutes, int seconds, int milliseconds, DateDifferentialType differentialType)
	{
		return CreateDifferential(millennia, centuries, decades, years, months, weeks, days, hours, minutes, seconds, milliseconds, differentialType, DetailType.Milliseconds, DateTime.Now);
	}
	public static DateDifferential CreateDifferential(int millennia, int centuries, int decades, int years, int months, int weeks, int days, int hours, int minutes, int seconds, int milliseconds, DateDifferentialType differentialType, DetailType detail)
	{
		return CreateDifferential(millennia, centuries, decades, years, months, weeks, days, hours, minutes, seconds, milliseconds, differentialType, detail, DateTime.Now);
	}
	public static DateDifferential CreateDifferential(int millennia, int centuries, int decades, int years, int months, int weeks, int days, int hours, int minutes, int seconds, int milliseconds, DateDifferentialType differentialType, DetailType detail, DateTime startingDate)
	{
		return CreateDifferential(millennia, centuries, decades, years, months, weeks, days, hours, minutes, seconds, milliseconds, differentialType, detail, startingDate, true, true, true, true, true, true, true);
	}
	/// <summary>
	/// Applies the amounts largest unit first, and AddYears and AddMonths clamp to the end of
	/// shorter months: from January 31, one month then one day lands on March 1. Reading the result
	/// back can give counts other than those passed in, such as 12 months returning as Years 1.
	/// </summary>
	public static DateDifferential CreateDifferential(int millennia, int centuries, int decades, int years, int months, int weeks, int days, int hours, int minutes, int seconds, int milliseconds, DateDifferentialType differentialType, DetailType detail, DateTime startingDate, bool calculateMillennia, bool calculateCenturies, bool calculateDecades, bool calculateYears, bool calculateMonths, bool calculateWeeks, bool calculateDays)
	{
		DateTime beginningDate = startingDate;
		DateTime endingDate = startingDate;
		DateDifferential retValue;

		// Only one copy of startingDate moves; with all amounts zero the two dates match and the
		// result is Equal, not Ascending.
		if (differentialType == DateDifferentialType.Ascending) {
			beginningDate = beginningDate.AddYears(millennia*1000);
			beginningDate = beginningDate.AddYears(centuries*100);
			beginningDate = beginningDate.AddYears(decades*10);
			beginningDate = beginningDate.AddYears(years);
			beginningDate = beginningDate.AddMonths(months);
			beginningDate = beginningDate.AddDays(weeks*7);
			beginningDate = beginningDate.AddDays(days);
			beginningDate = beginningDate.AddHours(hours);
			beginningDate = beginningDate.AddMinutes(minutes);
			beginningDate = beginningDate.AddSeconds(seconds);
			beginningDate = beginningDate.AddMilliseconds(milliseconds);
			// The earlier date goes first, so the result's Type is Ascending, as asked for.
			retValue = new DateDifferential(endingDate, beginningDate, calculateMillennia, calculateCenturies, calculateDecades, calculateYears, calculateMonths, calculateWeeks, calculateDays, detail);
		} else if (differentialType == DateDifferentialType.Descending) {
			// Subtracts the same amounts in the same largest-first order, moving endingDate back
			// from startingDate.
			endingDate = endingDate.AddYears((0-millennia) * 1000); 
			endingDate = endingDate.AddYears((0-centuries) * 100);
			endingDate = endingDate.AddYears((0 - decades) * 10);
			endingDate = endingDate.AddYears(0 - years);
			endingDate = endingDate.AddMonths(0 - months);
			endingDate = endingDate.AddDays((0-weeks) * 7);
			endingDate = endingDate.AddDays(0 - days);
			endingDate = endingDate.AddHours(0 - hours);
			endingDate = endingDate.AddMinutes(0 - minutes);
			endingDate = endingDate.AddSeconds(0 - seconds);
			endingDate = endingDate.AddMilliseconds(0 - milliseconds);
			// The later date goes first, so the result's Type is Descending, as asked for.
			retValue =new DateDifferential(beginningDate, endingDate, calculateMillennia, calculateCenturies, calculateDecades, calculateYears, calculateMonths, calculateWeeks, calculateDays, detail);
		} else {
			// Any other type, Equal included, ignores the amounts and passes startingDate twice,
			// so the result is Equal with every count null.
			retValue =new DateDifferential(endingDate, beginningDate, calculateMillennia, calculateCenturies, calculateDecades, calculateYears, calculateMonths, calculateWeeks, calculateDays, detail);
		}
		return retValue;
	}
}
