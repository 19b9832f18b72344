/*
 * Returns true for every entry without storing it anywhere.
 */
using Atlas.Common;

namespace Atlas.LogToSqlCe
{
    internal sealed class AtlasDefault : LogToSqlCeHelper, ILogToSqlCeBehavior
    {
        public bool Log(LogEntity entity)
        {

            return true;
        }
    }
}
