/*
 * Reads and writes named extra parameters on IDbSettings. Names match case-insensitively under the
 * current culture, a missing parameter reads as an empty string, and a write updates the first
 * match or appends a new entry.
 */
using System;
using System.Linq;

namespace CynoDor.Contracts.Data
{
    public static class Extensions
    {
        public static string GetParameter(this IDbSettings settings, string name)
        {
            // A null settings object, a null list or an empty list all give an empty string rather
            // than null, so callers can use the result directly.
            if (settings == null || settings.AdditionalParameters == null || settings.AdditionalParameters.Count == 0) return "";

            IDbSettings.DbParameter parameter = settings.AdditionalParameters.FirstOrDefault(p => p.Name.Equals(name, StringComparison.CurrentCultureIgnoreCase));
            if (parameter != null) return parameter.Value;

            return "";
        }

        public static void SetParameter(this IDbSettings settings, string name, string value)
        {
            if (settings == null) return;

            IDbSettings.DbParameter parameter = settings.AdditionalParameters.FirstOrDefault(p => p.Name.Equals(name, StringComparison.CurrentCultureIgnoreCase));
            if (parameter == null)
            {
                settings.AdditionalParameters.Add(new IDbSettings.DbParameter(name, value));
            }
            else
            {
                parameter.Value = value;
            }
        }
    }
}
