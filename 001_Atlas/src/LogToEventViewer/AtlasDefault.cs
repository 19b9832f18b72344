/*
 * Writes the entity's message to the event log under the fixed source ALog; Convert.ToString turns
 * a null message into an empty string. Any failure goes to Helper.EventLogging and returns false.
 */
using System;
using Atlas.Common;

namespace Atlas.LogToEventViewer
{
    internal sealed class AtlasDefault : LogToEventViewerHelper, ILogToEventViewerBehavior
    {
        public bool Log(LogEntity entity)
        {
            try
            {
                this.EventSource = "ALog"; 
                return this.LogToEventViewer(entity.EventCode, entity.Severity, entity.Component, Convert.ToString(entity.Message));
            }
            catch(Exception ex)
            {
                Helper.EventLogging("Atlas.LogToEventViewer notification exception:\r\n" + ex.Message + "\r\n" + ex.StackTrace + "\r\n\r\nLog Message: " + Convert.ToString(entity.Message));
				return false;
            }
		}
    }
}
