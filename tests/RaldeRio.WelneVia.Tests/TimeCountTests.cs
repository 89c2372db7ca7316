using System;
using TimeCount;
using WelneVia;
using Xunit;

namespace RaldeRio.WelneVia.Tests
{
    public class TimeCountTests
    {
        [Fact]
        public void Encode64_Decode64_KeepTheTimeLogOnOneLine()
        {
            var df = new DataFormat { timeSpend = TimeSpan.FromMinutes(95), activeSession = 2, lastDateChange = new DateTime(2026, 1, 2, 3, 4, 5) };
            df.workingSessions.Add(2, new SessionInfo { isNew = true, operationPerformed = 7, timeSpend = TimeSpan.FromMinutes(30), startWorkingTime = new DateTime(2026, 1, 2, 1, 0, 0) });

            string line = Code.Encode64(df);
            var back = Assert.IsType<DataFormat>(Code.Decode64(line));

            Assert.DoesNotContain("\n", line);
            Assert.Equal(df.timeSpend, back.timeSpend);
            Assert.Equal(df.lastDateChange, back.lastDateChange);
            Assert.Equal(2, back.activeSession);
            Assert.Equal(7, back.workingSessions[2].operationPerformed);
            Assert.Equal(TimeSpan.FromMinutes(30), back.workingSessions[2].timeSpend);
        }
    }
}
