/*
 * Reports the machine name and the operating system's full name and version. Each OS getter reads
 * OsInfo first and, if that throws, falls back to the Visual Basic Computer.Info property of the
 * same meaning.
 */
using System;
using CynoDor.Shared.Tools;

namespace CynoDor.MapBasicHelper
{
    public class Environment
    {

        public static string GetComputerName()
        {
            return System.Environment.MachineName;
        }

        public static string GetOsFullName()
        {
            try
            {
                return new OsInfo().OsFullName;
            }
            catch (Exception)
            {
                return new My.MyComputer().Info.OSFullName;
            }
        }

        public static string GetOsVersion()
        {
            try
            {
                return new OsInfo().OsVersion;
            }
            catch (Exception)
            {
                return new My.MyComputer().Info.OSVersion;
            }
        }

    }
}
