/*
 * Schedule reply: the update time text and the required framework version text.
 */
namespace AtlasMaintenanceHost
{
    public class AutoUpdateScheduleData
    {
        public string ScheduledUpdateTime { get; set; }
        public string FrameworkPrerequisite { get; set; }
    }
}
