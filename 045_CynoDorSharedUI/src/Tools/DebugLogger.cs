/*
 * Implements Caliburn.Micro's ILog so the framework can log through it, but no method writes
 * anything: Info, Warn and Error all return without output, and the constructor only stores the
 * type passed in.
 */
using System;
using Caliburn.Micro;

namespace CynoDor.SharedUI.Tools
{
    public class DebugLogger :ILog
    {
        private readonly Type _type;
        
        public DebugLogger(Type type)
        {
            _type = type;
        }

        public void Info(string format, params object[] args)
        {
            if (format.StartsWith("No bindable", StringComparison.InvariantCultureIgnoreCase))
            {

                return;
            }

            if (format.StartsWith("Action Convention Not Applied", StringComparison.InvariantCultureIgnoreCase))
            {

                return;
            }
        }

        public void Warn(string format, params object[] args)
        {
        }

        public void Error(Exception exception)
        {
        }
    }
}
