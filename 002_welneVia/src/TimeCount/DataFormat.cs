using System;
using System.Collections.Generic;

namespace TimeCount
{
    /// <summary>Time spent on one project, stored Base64-encoded in "&lt;model&gt;.cstime".</summary>
    [Serializable]
    public class DataFormat
    {
        public TimeSpan timeSpend;
        public DateTime lastDateChange;
        public int activeSession;
        public Dictionary<int, SessionInfo> workingSessions = new Dictionary<int, SessionInfo>();

        /// <summary>The time rounded to the nearest second: past 500 ms it goes up one second.</summary>
        internal static TimeSpan RoundToSecond(TimeSpan time)
        {
            if (time.Milliseconds > 500)
                time = time.Add(TimeSpan.FromSeconds(1));
            return time;
        }

        /// <summary>The time as "HH:mm:ss", the hours counted in full (past 24 too).</summary>
        internal static string HoursText(TimeSpan time)
        {
            return ((int)time.TotalHours).ToString("00") + ":" + time.Minutes.ToString("00") + ":" + time.Seconds.ToString("00");
        }
    }

    /// <summary>One working session: from opening the model until it is closed.</summary>
    [Serializable]
    public class SessionInfo
    {
        public bool isNew;
        public int operationPerformed;
        public TimeSpan timeSpend;
        public DateTime startWorkingTime;
    }
}

namespace TimeCounter
{
    /// <summary>The older .cstime format; RWData.Read converts it to TimeCount.DataFormat.</summary>
    [Serializable]
    public class DataFormat
    {
        public DateTime lastDateChange;
        public int activeSession;
        public System.Collections.Generic.Dictionary<int, SessionInfo> workingSessions = new System.Collections.Generic.Dictionary<int, SessionInfo>();
    }

    [Serializable]
    public class SessionInfo
    {
        public bool isNew;
        public int operationPerformed;
        public TimeSpan timeSpend;
        public DateTime startWorkingTime;
    }
}
