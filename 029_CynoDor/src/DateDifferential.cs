/*
 * Measures the span between two DateTime values, breaks it into counts of calendar units from
 * millennia down to milliseconds, and can render that breakdown as English text. The main
 * constructor may round both dates up to the chosen detail level and classifies their order. It
 * then walks one cursor back from the later date toward the earlier one, largest unit first, so
 * each count covers only what the larger units left over. The shorter constructors and the
 * CreateDifferential factories all end in that constructor; the factories first build the second
 * date by offsetting a starting date by the given unit amounts. ToString reads the resulting
 * counts, which stay null for units that were not computed.
 */
using System;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;

/// <summary>
/// ComVisible(false) keeps this type out of the COM type library even if the assembly is
/// COM-visible.
/// </summary>
[ComVisible(false)]
public class DateDifferential
{
    /// <summary>
    /// Order of the two dates as passed to the constructor: Ascending when the first is earlier,
    /// Descending when the first is later, Equal when they match down to the millisecond.
    /// </summary>
    public enum DateDifferentialType
    {
        Ascending,
        Descending,
        Equal
    }

    /// <summary>
    /// Finest unit the breakdown reaches. The constructor compares members with CompareTo, which
    /// follows declaration order (Days lowest, Milliseconds highest). Reordering the members would
    /// change both the rounding and which small units get counted.
    /// </summary>
    public enum DetailType
    {
        Days,
        Hours,
        Minutes,
        Seconds,
        Milliseconds
    }

    /// <summary>
    /// Every field is assigned only through the private setters, and only the constructor calls
    /// them, so an instance is fixed once built.
    /// </summary>
    private DateDifferential.DateDifferentialType m_Type;
    private DateDifferential.DetailType m_AmountOfDetail;
    /// <summary>
    /// Each unit count stays null when its unit was skipped: its flag was off, the span was below
    /// its threshold, the detail level excluded it, or the dates were Equal.
    /// </summary>
    private int? m_Millennia;
    private int? m_Centuries;
    private int? m_Decades;
    private int? m_Years;
    private int? m_Months;
    private int? m_Weeks;
    private int? m_Days;
    private int? m_Hours;
    private int? m_Minutes;
    private int? m_Seconds;
    private int? m_Milliseconds;
    /// <summary>
    /// Assigned only for non-Equal dates; for Equal dates it keeps its default of TimeSpan.Zero.
    /// </summary>
    private TimeSpan m_Difference;
    /// <summary>
    /// Holds the date after any rounding in the constructor, not the raw argument.
    /// </summary>
    private DateTime m_EarlierDate;
    private DateTime m_LaterDate;

    public DateDifferential.DateDifferentialType Type
    {
        get
        {
            return this.m_Type;
        }

        private set
        {
            this.m_Type = value;
        }
    }

    public DateDifferential.DetailType AmountOfDetail
    {
        get
        {
            return this.m_AmountOfDetail;
        }

        private set
        {
            this.m_AmountOfDetail = value;
        }
    }

    public int? Millennia
    {
        get
        {
            return this.m_Millennia;
        }

        private set
        {
            this.m_Millennia = value;
        }
    }

    public int? Centuries
    {
        get
        {
            return this.m_Centuries;
        }

        private set
        {
            this.m_Centuries = value;
        }
    }

    public int? Decades
    {
        get
        {
            return this.m_Decades;
        }

        private set
        {
            this.m_Decades = value;
        }
    }

    public int? Years
    {
        get
        {
            return this.m_Years;
        }

        private set
        {
            this.m_Years = value;
        }
    }

    public int? Months
    {
        get
        {
            return this.m_Months;
        }

        private set
        {
            this.m_Months = value;
        }
    }

    public int? Weeks
    {
        get
        {
            return this.m_Weeks;
        }

        private set
        {
            this.m_Weeks = value;
        }
    }

    public int? Days
    {
        get
        {
            return this.m_Days;
        }

        private set
        {
            this.m_Days = value;
        }
    }

    public int? Hours
    {
        get
        {
            return this.m_Hours;
        }

        private set
        {
            this.m_Hours = value;
        }
    }

    public int? Minutes
    {
        get
        {
            return this.m_Minutes;
        }

        private set
        {
            this.m_Minutes = value;
        }
    }

    public int? Seconds
    {
        get
        {
            return this.m_Seconds;
        }

        private set
        {
            this.m_Seconds = value;
        }
    }

    public int? Milliseconds
    {
        get
        {
            return this.m_Milliseconds;
        }

        private set
        {
            this.m_Milliseconds = value;
        }
    }

    public TimeSpan Difference
    {
        get
        {
            return this.m_Difference;
        }

        private set
        {
            this.m_Difference = value;
        }
    }

    public DateTime EarlierDate
    {
        get
        {
            return this.m_EarlierDate;
        }

        private set
        {
            this.m_EarlierDate = value;
        }
    }

    public DateTime LaterDate
    {
        get
        {
            return this.m_LaterDate;
        }

        private set
        {
            this.m_LaterDate = value;
        }
    }

    /// <summary>
    /// Compares date with the clock, which is read once at construction. A past date gives
    /// Ascending and a future date gives Descending, at full Milliseconds detail.
    /// </summary>
    public DateDifferential(DateTime date)
        : this(date, DateTime.Now)
    {
    }

    public DateDifferential(DateTime date, DateDifferential.DetailType detail)
        : this(date, DateTime.Now, detail)
    {
    }

    public DateDifferential(DateTime firstDate, DateTime secondDate)
        : this(firstDate, secondDate, DateDifferential.DetailType.Milliseconds)
    {
    }

    /// <summary>
    /// Turns on every large-unit flag. The detail level then decides which of Hours through
    /// Milliseconds are counted.
    /// </summary>
    public DateDifferential(DateTime firstDate, DateTime secondDate, DateDifferential.DetailType detail)
        : this(firstDate, secondDate, true, true, true, true, true, true, true, detail)
    {
    }

    /// <summary>
    /// The calculate flags control millennia through days. Hours, minutes, seconds and milliseconds
    /// follow detail instead. No date is range-checked here, so the DateTime Add calls below throw
    /// ArgumentOutOfRangeException if a step leaves the DateTime range.
    /// </summary>
    public DateDifferential(DateTime firstDate, DateTime secondDate, bool calculateMillennia, bool calculateCenturies, bool calculateDecades, bool calculateYears, bool calculateMonths, bool calculateWeeks, bool calculateDays, DateDifferential.DetailType detail)
    {

        this.AmountOfDetail = detail;
        // Rounding runs from finest to coarsest, so the carry made by one stage is cleared by the
        // next. Example with detail Minutes: 10:15:30 and 10:20:00 have no milliseconds, so the
        // first stage does nothing. The seconds stage cuts them to 10:15 and 10:20 and moves both
        // to 10:16 and 10:21, a 5-minute span.
        if (detail.CompareTo(DateDifferential.DetailType.Milliseconds) < 0)
        {
            // Both dates are cut and both move forward one second, even if only one had a
            // fraction. The span is therefore that of the truncated values: 10:00:00.000 and
            // 10:00:05.500 become 10:00:01 and 10:00:06, five seconds apart.
            if (firstDate.Millisecond > 0 || secondDate.Millisecond > 0)
            {
                firstDate = firstDate.AddMilliseconds(-firstDate.Millisecond);
                secondDate = secondDate.AddMilliseconds(-secondDate.Millisecond);
                firstDate = firstDate.AddSeconds(1.0);
                secondDate = secondDate.AddSeconds(1.0);
            }
        }
        if (detail.CompareTo(DateDifferential.DetailType.Seconds) < 0)
        {
            if (firstDate.Second > 0 || secondDate.Second > 0)
            {
                firstDate = firstDate.AddSeconds(-firstDate.Second);
                secondDate = secondDate.AddSeconds(-secondDate.Second);
                firstDate = firstDate.AddMinutes(1.0);
                secondDate = secondDate.AddMinutes(1.0);
            }
        }
        // Runs after the seconds stage so that the minute added there is itself cleared when
        // detail is Hours or Days.
        if (detail.CompareTo(DateDifferential.DetailType.Minutes) < 0)
        {
            if (firstDate.Minute > 0 || secondDate.Minute > 0)
            {
                firstDate = firstDate.AddMinutes(-firstDate.Minute);
                secondDate = secondDate.AddMinutes(-secondDate.Minute);
                firstDate = firstDate.AddHours(1.0);
                secondDate = secondDate.AddHours(1.0);
            }
        }
        // Only reached for detail Days. Both dates are pushed to the next midnight, so the span
        // counts whole calendar days.
        if (detail.CompareTo(DateDifferential.DetailType.Hours) < 0)
        {
            if (firstDate.Hour > 0 || secondDate.Hour > 0)
            {
                firstDate = firstDate.AddHours(-firstDate.Hour);
                secondDate = secondDate.AddHours(-secondDate.Hour);
                firstDate = firstDate.AddDays(1.0);
                secondDate = secondDate.AddDays(1.0);
            }
        }

        // Compares by component, which ignores sub-millisecond ticks and DateTimeKind, so values
        // differing only there are Equal. The Compare calls below still order by ticks.
        if (firstDate.Year == secondDate.Year && firstDate.Month == secondDate.Month && firstDate.Day == secondDate.Day && firstDate.Hour == secondDate.Hour && firstDate.Minute == secondDate.Minute && firstDate.Second == secondDate.Second && firstDate.Millisecond == secondDate.Millisecond)
        {
            this.Type = DateDifferential.DateDifferentialType.Equal;
        }
        else if (DateTime.Compare(firstDate, secondDate) > 0)
        {
            this.Type = DateDifferential.DateDifferentialType.Descending;
        }
        else
        {
            this.Type = DateDifferential.DateDifferentialType.Ascending;
        }
        // For Equal input the first date becomes EarlierDate, because Compare returns at most 0.
        this.EarlierDate = (DateTime.Compare(firstDate, secondDate) <= 0) ? firstDate : secondDate;
        this.LaterDate = (DateTime.Compare(firstDate, secondDate) <= 0) ? secondDate : firstDate;
        if (this.Type != DateDifferential.DateDifferentialType.Equal)
        {
            // Cursor shared by every unit loop below. Each loop leaves it at the latest point
            // still at or after EarlierDate, and the next, smaller unit counts from there.
            DateTime testDate = this.LaterDate;
            this.Difference = testDate.Subtract(this.EarlierDate);
            // Below the threshold Millennia stays null rather than 0. The non-short-circuit &
            // evaluates both bool operands, which gives the same result as && here.
            if (this.Difference.TotalDays >= 365249.0 & calculateMillennia)
            {
                this.Millennia = new int?(0);
                // Counts steps while the cursor is at or after EarlierDate. The final step always
                // overshoots, so the two lines after the loop undo one step. The result is the
                // largest n for which LaterDate minus n thousand years is still not before
                // EarlierDate.
                while (testDate.CompareTo(this.EarlierDate) >= 0)
                {
                    this.Millennia = this.Millennia.HasValue ? new int?(unchecked(this.Millennia.GetValueOrDefault() + 1)) : default(int?);
                    testDate = testDate.AddYears(-1000);
                }
                testDate = testDate.AddYears(1000);
                this.Millennia = this.Millennia.HasValue ? new int?(unchecked(this.Millennia.GetValueOrDefault() - 1)) : default(int?);
            }
            // Same count-then-undo pattern for 100-year steps, starting from wherever the
            // millennia stage left the cursor.
            if (this.Difference.TotalDays >= 36524.0 & calculateCenturies)
            {
                this.Centuries = new int?(0);
                while (testDate.CompareTo(this.EarlierDate) >= 0)
                {
                    this.Centuries = this.Centuries.HasValue ? new int?(unchecked(this.Centuries.GetValueOrDefault() + 1)) : default(int?);
                    testDate = testDate.AddYears(-100);
                }
                testDate = testDate.AddYears(100);
                this.Centuries = this.Centuries.HasValue ? new int?(unchecked(this.Centuries.GetValueOrDefault() - 1)) : default(int?);
            }
            if (this.Difference.TotalDays >= 3653.0 & calculateDecades)
            {
                this.Decades = new int?(0);
                while (testDate.CompareTo(this.EarlierDate) >= 0)
                {
                    this.Decades = this.Decades.HasValue ? new int?(unchecked(this.Decades.GetValueOrDefault() + 1)) : default(int?);
                    testDate = testDate.AddYears(-10);
                }
                testDate = testDate.AddYears(10);
                this.Decades = this.Decades.HasValue ? new int?(unchecked(this.Decades.GetValueOrDefault() - 1)) : default(int?);
            }
            // Example, 2020-01-01 00:00 to 2021-03-15 12:00: Years steps to 2020-03-15 then
            // overshoots, giving 1. Months reaches 2020-01-15, giving 2. Weeks reaches 2020-01-01
            // 12:00, giving 2. Days gives 0, Hours gives 12, and the smaller units give 0.
            if (this.Difference.TotalDays >= 365.0 & calculateYears)
            {
                this.Years = new int?(0);
                while (testDate.CompareTo(this.EarlierDate) >= 0)
                {
                    this.Years = this.Years.HasValue ? new int?(unchecked(this.Years.GetValueOrDefault() + 1)) : default(int?);
                    testDate = testDate.AddYears(-1);
                }
                testDate = testDate.AddYears(1);
                this.Years = this.Years.HasValue ? new int?(unchecked(this.Years.GetValueOrDefault() - 1)) : default(int?);
            }

            // Months, weeks and days have no threshold. For a short span they are 0, not null,
            // whenever their flag is on.
            if (calculateMonths)
            {
                this.Months = new int?(0);
                while (testDate.CompareTo(this.EarlierDate) >= 0)
                {
                    this.Months = this.Months.HasValue ? new int?(unchecked(this.Months.GetValueOrDefault() + 1)) : default(int?);
                    testDate = testDate.AddMonths(-1);
                }
                testDate = testDate.AddMonths(1);
                this.Months = this.Months.HasValue ? new int?(unchecked(this.Months.GetValueOrDefault() - 1)) : default(int?);
            }
            if (calculateWeeks)
            {
                this.Weeks = new int?(0);
                while (testDate.CompareTo(this.EarlierDate) >= 0)
                {
                    this.Weeks = this.Weeks.HasValue ? new int?(unchecked(this.Weeks.GetValueOrDefault() + 1)) : default(int?);
                    testDate = testDate.AddDays(-7.0);
                }
                testDate = testDate.AddDays(7.0);
                this.Weeks = this.Weeks.HasValue ? new int?(unchecked(this.Weeks.GetValueOrDefault() - 1)) : default(int?);
            }
            // Each loop runs once per unit it counts. With Days off and a two-year span, the Hours
            // loop runs about 17,520 times.
            if (calculateDays)
            {
                this.Days = new int?(0);
                while (testDate.CompareTo(this.EarlierDate) >= 0)
                {
                    this.Days = this.Days.HasValue ? new int?(unchecked(this.Days.GetValueOrDefault() + 1)) : default(int?);
                    testDate = testDate.AddDays(-1.0);
                }
                testDate = testDate.AddDays(1.0);
                this.Days = this.Days.HasValue ? new int?(unchecked(this.Days.GetValueOrDefault() - 1)) : default(int?);
            }
            // From here on the detail level, not a flag, decides the unit. Rounding has already
            // zeroed any finer components that these loops skip.
            if (detail.CompareTo(DateDifferential.DetailType.Hours) >= 0)
            {
                this.Hours = new int?(0);
                while (testDate.CompareTo(this.EarlierDate) >= 0)
                {
                    this.Hours = this.Hours.HasValue ? new int?(unchecked(this.Hours.GetValueOrDefault() + 1)) : default(int?);
                    testDate = testDate.AddHours(-1.0);
                }
                testDate = testDate.AddHours(1.0);
                this.Hours = this.Hours.HasValue ? new int?(unchecked(this.Hours.GetValueOrDefault() - 1)) : default(int?);
            }
            if (detail.CompareTo(DateDifferential.DetailType.Minutes) >= 0)
            {
                this.Minutes = new int?(0);
                while (testDate.CompareTo(this.EarlierDate) >= 0)
                {
                    this.Minutes = this.Minutes.HasValue ? new int?(unchecked(this.Minutes.GetValueOrDefault() + 1)) : default(int?);
                    testDate = testDate.AddMinutes(-1.0);
                }
                testDate = testDate.AddMinutes(1.0);
                this.Minutes = this.Minutes.HasValue ? new int?(unchecked(this.Minutes.GetValueOrDefault() - 1)) : default(int?);
            }
            if (detail.CompareTo(DateDifferential.DetailType.Seconds) >= 0)
            {
                this.Seconds = new int?(0);
                while (testDate.CompareTo(this.EarlierDate) >= 0)
                {
                    this.Seconds = this.Seconds.HasValue ? new int?(unchecked(this.Seconds.GetValueOrDefault() + 1)) : default(int?);
                    testDate = testDate.AddSeconds(-1.0);
                }
                testDate = testDate.AddSeconds(1.0);
                this.Seconds = this.Seconds.HasValue ? new int?(unchecked(this.Seconds.GetValueOrDefault() - 1)) : default(int?);
            }
            // Steps one millisecond at a time; when Seconds was counted this stays below 1000.
            // Ticks finer than a millisecond are never counted.
            if (detail.CompareTo(DateDifferential.DetailType.Milliseconds) >= 0)
            {
                this.Milliseconds = new int?(0);
                while (testDate.CompareTo(this.EarlierDate) >= 0)
                {
                    this.Milliseconds = this.Milliseconds.HasValue ? new int?(unchecked(this.Milliseconds.GetValueOrDefault() + 1)) : default(int?);
                    testDate = testDate.AddMilliseconds(-1.0);
                }
                testDate = testDate.AddMilliseconds(1.0);
                this.Milliseconds = this.Milliseconds.HasValue ? new int?(unchecked(this.Milliseconds.GetValueOrDefault() - 1)) : default(int?);
            }
        }
    }

    /// <summary>
    /// Uses the current clock as the starting date.
    /// </summary>
    public static DateDifferential CreateDifferential(DateTime minDateDiff, DateDifferential.DateDifferentialType differentialType)
    {
        return DateDifferential.CreateDifferential(minDateDiff, DateTime.Now, differentialType);
    }

    /// <summary>
    /// Turns minDateDiff into unit amounts by subtracting the components of DateTime.MinValue
    /// (0001-01-01 00:00:00.000). For example, 0003-02-10 06:00 becomes 2 years, 1 month, 9 days
    /// and 6 hours. Millennia, centuries, decades and weeks are passed as 0.
    /// </summary>
    public static DateDifferential CreateDifferential(DateTime minDateDiff, DateTime startingDate, DateDifferential.DateDifferentialType differentialType)
    {
        return CreateDifferential(0, 0, 0, minDateDiff.Year - DateTime.MinValue.Year, minDateDiff.Month - DateTime.MinValue.Month, 0, minDateDiff.Day - DateTime.MinValue.Day, minDateDiff.Hour - DateTime.MinValue.Hour, minDateDiff.Minute - DateTime.MinValue.Minute, minDateDiff.Second - DateTime.MinValue.Second, minDateDiff.Millisecond - DateTime.MinValue.Millisecond, differentialType, DateDifferential.DetailType.Milliseconds, startingDate);
    }

    /// <summary>
    /// Full Milliseconds detail from the current clock.
    /// </summary>
    public static DateDifferential CreateDifferential(int millennia, int centuries, int decades, int years, int months, int weeks, int days, int hours, int minutes, int seconds, int milliseconds, DateDifferential.DateDifferentialType differentialType)
    {
        return DateDifferential.CreateDifferential(millennia, centuries, decades, years, months, weeks, days, hours, minutes, seconds, milliseconds, differentialType, DateDifferential.DetailType.Milliseconds, DateTime.Now);
    }

    public static DateDifferential CreateDifferential(int millennia, int centuries, int decades, int years, int months, int weeks, int days, int hours, int minutes, int seconds, int milliseconds, DateDifferential.DateDifferentialType differentialType, DateDifferential.DetailType detail)
    {
        return DateDifferential.CreateDifferential(millennia, centuries, decades, years, months, weeks, days, hours, minutes, seconds, milliseconds, differentialType, detail, DateTime.Now);
    }

    public static DateDifferential CreateDifferential(int millennia, int centuries, int decades, int years, int months, int weeks, int days, int hours, int minutes, int seconds, int milliseconds, DateDifferential.DateDifferentialType differentialType, DateDifferential.DetailType detail, DateTime startingDate)
    {
        return DateDifferential.CreateDifferential(millennia, centuries, decades, years, months, weeks, days, hours, minutes, seconds, milliseconds, differentialType, detail, startingDate, true, true, true, true, true, true, true);
    }

    /// <summary>
    /// Builds the second date by applying the amounts to startingDate, then measures it against
    /// startingDate with the given flags and detail.
    /// </summary>
    public static DateDifferential CreateDifferential(int millennia, int centuries, int decades, int years, int months, int weeks, int days, int hours, int minutes, int seconds, int milliseconds, DateDifferential.DateDifferentialType differentialType, DateDifferential.DetailType detail, DateTime startingDate, bool calculateMillennia, bool calculateCenturies, bool calculateDecades, bool calculateYears, bool calculateMonths, bool calculateWeeks, bool calculateDays)
    {
        DateTime earlier = startingDate;
        DateTime later = startingDate;
        DateDifferential diff;
        // The local named earlier is moved forward and passed as the second date, with
        // startingDate first. Positive amounts therefore produce an Ascending result; negative
        // amounts move it back and produce Descending.
        if (differentialType == DateDifferential.DateDifferentialType.Ascending)
        {
            // The checked multiplications throw OverflowException on int overflow. Amounts are
            // applied largest first, and this order matters because AddMonths clamps the day of
            // the month. Jan 31 plus 1 month plus 1 day gives Mar 1 in a non-leap year.
            earlier = earlier.AddYears(checked(millennia * 1000));
            earlier = earlier.AddYears(checked(centuries * 100));
            earlier = earlier.AddYears(checked(decades * 10));
            earlier = earlier.AddYears(years);
            earlier = earlier.AddMonths(months);
            earlier = earlier.AddDays(checked(weeks * 7));
            earlier = earlier.AddDays(days);
            earlier = earlier.AddHours(hours);
            earlier = earlier.AddMinutes(minutes);
            earlier = earlier.AddSeconds(seconds);
            earlier = earlier.AddMilliseconds(milliseconds);
            diff = new DateDifferential(later, earlier, calculateMillennia, calculateCenturies, calculateDecades, calculateYears, calculateMonths, calculateWeeks, calculateDays, detail);
        }
        else if (differentialType == DateDifferential.DateDifferentialType.Descending)
        {
            // Same amounts, negated and applied to the local named later. Checked negation throws
            // OverflowException for int.MinValue.
            later = later.AddYears(checked(-millennia * 1000));
            later = later.AddYears(checked(-centuries * 100));
            later = later.AddYears(checked(-decades * 10));
            later = later.AddYears(checked(-years));
            later = later.AddMonths(checked(-months));
            later = later.AddDays(checked(-weeks * 7));
            later = later.AddDays(checked(-days));
            later = later.AddHours(checked(-hours));
            later = later.AddMinutes(checked(-minutes));
            later = later.AddSeconds(checked(-seconds));
            later = later.AddMilliseconds(checked(-milliseconds));
            // startingDate goes first and the moved-back date second, so positive amounts give a
            // Descending result.
            diff = new DateDifferential(earlier, later, calculateMillennia, calculateCenturies, calculateDecades, calculateYears, calculateMonths, calculateWeeks, calculateDays, detail);
        }
        else
        {
            // Both locals are still startingDate here, so the result is Equal with every count
            // null, whatever amounts were passed.
            diff = new DateDifferential(later, earlier, calculateMillennia, calculateCenturies, calculateDecades, calculateYears, calculateMonths, calculateWeeks, calculateDays, detail);
        }
        return diff;
    }

    /// <summary>
    /// Joins the positive counts, largest unit first, with singular or plural unit words. Null and
    /// zero counts are skipped, so an Equal result gives an empty string.
    /// </summary>
    public override string ToString()
    {
        string result = "";
        if (this.Millennia.HasValue && Millennia > 0)
        {
            result = result + Millennia.ToString() + " Millenni" + (Millennia > 1 ? "a" : "um");
        }
        if (this.Centuries.HasValue && Centuries > 0)
        {
            // IIf puts a separator in front of every part except the first.
            result = result + (Interaction.IIf(result == "", "", ", ")) + Centuries.ToString() + " Centur" + (Centuries > 1 ? "ies" : "y");
        }
        if (this.Decades.HasValue && Decades > 0)
        {
            result = result + (Interaction.IIf(result == "", "", ", ")) + Decades.ToString() + " Decade" + (Decades > 1 ? "s" : "");
        }
        if (this.Years.HasValue && Years > 0)
        {
            result = result + (Interaction.IIf(result == "", "", ", ")) + Years.ToString() + " year" + (Years > 1 ? "s" : "");
        }
        if (this.Months.HasValue && Months > 0)
        {
            result = result + (Interaction.IIf(result == "", "", ", ")) + Months.ToString() + " month" + (Months > 1 ? "s" : "");
        }
        if (this.Weeks.HasValue && Weeks > 0)
        {
            result = result + (Interaction.IIf(result == "", "", ", ")) + Weeks.ToString() + " week" + (Weeks > 1 ? "s" : "");
        }
        if (this.Days.HasValue && Days > 0)
        {
            result = result + (Interaction.IIf(result == "", "", ", ")) + Days.ToString() + " day" + (Days > 1 ? "s" : "");
        }
        if (this.Hours.HasValue && Hours > 0)
        {
            result = result + (Interaction.IIf(result == "", "", ", ")) + Hours.ToString() + " Hour" + (Hours > 1 ? "s" : "");
        }
        if (this.Minutes.HasValue && Minutes > 0)
        {
            result = result + (Interaction.IIf(result == "", "", ", ")) + Minutes.ToString() + " Minute" + (Minutes > 1 ? "s" : "");
        }
        if (this.Seconds.HasValue && Seconds > 0)
        {
            result = result + (Interaction.IIf(result == "", "", ", ")) + Seconds.ToString() + " Second" + (Seconds > 1 ? "s" : "");
        }
        if (this.Milliseconds.HasValue && Milliseconds > 0)
        {
            result = result + (Interaction.IIf(result == "", "", ", ")) + Milliseconds.ToString() + " Millisecond" + (Milliseconds > 1 ? "s" : "");
        }
        // Splits on commas only to find the last part. Every part after the first begins with the
        // space that followed its comma.
        string[] strArray = result.Split(new char[] { ',' });
        unchecked
        {
            if (strArray.Length > 1)
            {
                // Puts "and" before the last part. With exactly two parts the comma before it is
                // removed too. With three or more parts only the part's text is matched, so its
                // comma stays. Replace swaps every occurrence of the matched text.
                result = result.Replace((strArray.Length != 2 ? "" : ",") + strArray[strArray.Length - 1], " and " + strArray[strArray.Length - 1]);
            }
            return result;
        }
    }
}
