/*
 * Shows exceptions to the user or writes them to the protocol, and defines the exceptions used by
 * the export workflow. Show hands the exception to a Message built on Globals.GetInfo. Write turns
 * it into an Info record and passes that to a Protocol built on the same info object. The nested
 * exception types either carry a fixed message or take the caller's text.
 */
using System;
using CynoDor.Shared;
using CynoDor.Shared.Error;
using CynoDor.Shared.Error.Base;

namespace CynoDor.MapAndReport.Tools {

    /// <summary>
    /// Handles Errors that outstand the level of an Warning and writes them to the protocol file
    /// </summary>
    public class ErrorHandler {

        public static void Show(Exception ex) {
            // A new Message is created on each call, so no display state carries over between
            // errors.
            new Message(Globals.GetInfo).Show(ex);
        }
        public static void Write(Exception ex) {
            // Wraps the exception in an Info record so both Write overloads reach the protocol by
            // one path.
            Write(new Info(ex));
        }
        public static void Write(Info info) {
            new Protocol(Globals.GetInfo).Write(info);
        }
        /// <summary>
        /// These nested types derive from WarningException, so they share that base type's
        /// handling.
        /// </summary>
        public class MapInfoInactiveException : WarningException {
            public MapInfoInactiveException()
                : base("MapInfo ist nicht aktiv!") {
            }
        }
        public class InvalidFrontWindowException : WarningException {
            public InvalidFrontWindowException()
                : base("Das ausgewählte Fenster ist kein Kartenfenster!") {
            }
        }
        public class NoMapInfoSelectionException : WarningException {
            public NoMapInfoSelectionException()
                : base("Es wurden keine Objekte in MapInfo selektiert!") {
            }
        }
        public class NoDataInTableFoundException : WarningException {
            public NoDataInTableFoundException(string message)
                : base(message) {
            }
        }
        public class ReportParsingException : WarningException {
            public ReportParsingException(string message)
                : base(message) {
            }
        }
        public class ReportObjectNotReadyException : WarningException {
            public ReportObjectNotReadyException(string message)
                : base(message) {
            }
        }
        /// <summary>
        /// Unlike the others, this one derives from BaseException and can keep the underlying
        /// failure as its inner exception.
        /// </summary>
        public class ReportExportErrorException : BaseException {
            public ReportExportErrorException(string message)
                : base(message) {
            }
            public ReportExportErrorException(string message, Exception innerException)
                : base(message, innerException) {
            }
        }
    }
}
