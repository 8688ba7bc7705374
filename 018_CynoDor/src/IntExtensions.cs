using Microsoft.VisualBasic;
using System;
using System.Windows;

namespace CynoDor
{
    public static class IntExtensions
    {
        /// <summary>
        /// Runs the action value times; zero or negative runs nothing.
        /// </summary>
        public static void Times(int value, Action action)
        {
            for (int i = 0; i <= value - 1; i++)
                action();
        }

        public static void Times(int value, Action<int> action)
        {
            for (int i = 0; i <= value - 1; i++)
                action(i);
        }

        public static bool IsEven(int value)
        {
            // A negative odd value gives remainder -1, which is why IsOdd negates instead of
            // testing for 1.
            return value % 2 == 0;
        }

        public static bool IsOdd(int value)
        {
            return !IsEven(value);
        }
    }
}
