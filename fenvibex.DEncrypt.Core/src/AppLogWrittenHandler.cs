/*
 * Callback shape for an app log message, its user-visibility flag and event-log severity.
 */
using System.Diagnostics;

namespace fenvibex.DEncrypt.Core
{
    public delegate void AppLogWrittenHandler(string message, bool showUser, EventLogEntryType type);
}
