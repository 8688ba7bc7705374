/*
 * Debug writer that sends each message according to DebugType: File goes to the inherited
 * WriteLogEntry, Database goes to WriteDatabase, and any other value drops it. Exceptions while
 * writing are logged to Globals.Info.Protocol and not passed to the caller.
 */
using System;
using CynoDor.Contracts;
using CynoDor.Project.Contracts.Enums;
using CynoDor.Shared.Error.Base;
using CynoDor.Shared.Tools;

namespace CynoDor.Project.Contracts.Debug
{
	public class Debug
        : CynoDor.Shared.Error.Base.Debug
	{ 
        /// <summary>
        /// With append false, the existing ProtocolFile is deleted so logging starts fresh; a
        /// failed delete is logged and construction still completes.
        /// </summary>
        public Debug(
            IAppInfo appInfo,
            DebugType type,
            string connectionString = "",
            string fileName = "debug.txt",
            bool append = true)
            : base(appInfo)
        {
            DebugType = type;
            ConnectionString = connectionString;

            if (append)
            {
                return;
            }

            try
            {
                //Datei löschen
                InOut.TryDeleteFile(ProtocolFile);
            }
            catch (Exception ex)
            {
                Globals.Info.Protocol.Write(ex);
            }
        }

        private DebugType DebugType { get; set; }
        protected string ConnectionString { get; set; }

        public override void Write(string message, string category = null)
        {
            try
            {

                switch (DebugType)
                {
                    case DebugType.File:
                        WriteLogEntry(message, category);
                        break;
                    case DebugType.Database:
                        WriteDatabase(message, category);
                        break;
                    default:
                        break;
                }
            }
            catch (Exception ex)
            {
                Globals.Info.Protocol.Write(ex);
            }
        }

        /// <summary>
        /// Empty, so Database messages are discarded unless a subclass overrides it;
        /// ConnectionString is protected, so an override can read it.
        /// </summary>
        protected virtual void WriteDatabase(string message, string category)
        {

        }
    }
}
