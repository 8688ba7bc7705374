using System;
using Caliburn.Micro;
using CynoDor.Contracts;

namespace CynoDor.MapAndReport.Tools {
    public class DebugLogger : ILog {
        private readonly Type _type;

        public DebugLogger(Type type) {
            _type = type;
        }

        public void Info(string format, params object[] args) {
            if (format.StartsWithIC("No bindable")) { return; }
            if (format.StartsWithIC("Action Convention Not Applied")) { return; }
#if DEBUG
            System.Diagnostics.Debug.WriteLine(format, args);
#endif
        }

        public void Warn(string format, params object[] args) {
            System.Diagnostics.Debug.WriteLine(format, args);
        }

        public void Error(Exception exception) {
            System.Diagnostics.Debug.WriteLine(exception.Message);
        }
    }
}
