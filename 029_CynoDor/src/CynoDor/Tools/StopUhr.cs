/*
 * Measures elapsed milliseconds with Environment.TickCount. mBegin stays at construction time and
 * feeds the total, while every GetTime call resets mStart, so each call reports one lap.
 * AddTimeStamp collects lap lines in a lazily created builder, and GetMessage closes them with the
 * total.
 */
using System;

using System.Text;

namespace CynoDor.Tools
{
    public class StopUhr
    {
        int mBegin;
        int mStart;
        int mEnde;

        System.Text.StringBuilder mMessage;

        System.Text.StringBuilder MessageBuilder
        {
            get
            {
                if (mMessage == null)
                    mMessage = new StringBuilder();

                return mMessage;
            }
        }

        public StopUhr()
        {
            mBegin = System.Environment.TickCount;
            mStart = mBegin;
            mEnde = 0;
        }


        public string GetTime()
        {
            // Ticks are milliseconds, so 2500 becomes 2.5 seconds. Resetting mStart afterwards
            // starts the next lap.
            double time = (double)(System.Environment.TickCount - mStart) / 1000;
            mStart = System.Environment.TickCount;

            return "Zeitdauer: " + time.ToString() + " Sekunden!";
        }


        public string GetTimeComplete()
        {
            double time = (double)(System.Environment.TickCount - mBegin) / 1000;

            return "Zeitdauer (gesamt): " + time.ToString() + " Sekunden!";
        }

        /// <summary>
        /// Returns milliseconds, not seconds, and leaves mStart unchanged, so it does not start a
        /// new lap.
        /// </summary>
        public double GetTimeAsDouble()
        {
            return (double)(System.Environment.TickCount - mStart);
        }

        public void AddTimeStamp()
        {
            MessageBuilder.AppendLine();
        }


        public void AddTimeStamp(string msg)
        {
            if (!string.IsNullOrEmpty(msg))
                msg = msg + ": ";

            MessageBuilder.AppendLine(msg + GetTime());
        }


        public string GetMessage()
        {
            // Every call appends another total line to the same builder.
            MessageBuilder.AppendLine(GetTimeComplete());
            return MessageBuilder.ToString();
        }
    }
}
