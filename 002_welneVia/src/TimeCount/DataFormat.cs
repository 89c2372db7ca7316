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
