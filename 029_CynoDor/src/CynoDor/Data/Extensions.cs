/*
 * Reads and writes named string entries in the AdditionalParameters list of an IDbSettings,
 * matching names case-insensitively under the current culture. GetParameter returns an empty
 * string whenever the settings, the list or the entry is absent, so a missing value and an empty
 * value look the same to callers. SetParameter changes the first matching entry in place or
 * appends a new DbParameter when none matches.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace CynoDor.Data
{
    [StandardModule]
    [ComVisible(false)]
    public sealed class Extensions
    {
        public static string GetParameter(IDbSettings settings, string name)
        {
            if (settings == null || settings.AdditionalParameters == null || settings.AdditionalParameters.Count == 0)
            {
                return "";
            }

            // FirstOrDefault takes the first match only, so if the list holds both "Host" and
            // "HOST", the later entry is never read.
            IDbSettings.DbParameter dbParameter = Enumerable.FirstOrDefault(settings.AdditionalParameters, (IDbSettings.DbParameter ap) => ap.Name.Equals(name, StringComparison.CurrentCultureIgnoreCase));
            if (dbParameter != null)
            {
                return dbParameter.Value;
            }

            return "";
        }

        public static void SetParameter(IDbSettings settings, string name, string value)
        {
            if (settings != null)
            {
                IDbSettings.DbParameter dbParameter = Enumerable.FirstOrDefault(settings.AdditionalParameters, (IDbSettings.DbParameter ap) => ap.Name.Equals(name, StringComparison.CurrentCultureIgnoreCase));
                // A new entry keeps the name exactly as passed; an existing entry keeps its stored
                // name and only its value is replaced.
                if (dbParameter == null)
                {
                    settings.AdditionalParameters.Add(new IDbSettings.DbParameter(name, value));
                }
                else
                {
                    dbParameter.Value = value;
                }
            }
        }
    }
}
