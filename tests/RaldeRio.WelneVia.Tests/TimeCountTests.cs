/*
 * Tests the time-tracking handlers end to end on stub Revit. StartHandlers attaches the add-in to
 * a fresh RevitApplication, and Model writes a one-level .rvt with project info (tracking on, 15
 * idle minutes) plus an optional .cstime log. Documents are then opened, changed, saved and closed
 * while Application.timerLog, a static dictionary keyed by project id, is inspected. Each test
 * gets its own temporary folder and project id, so entries left by one test cannot match
 * another's. The Timer tests register the TimeDetail form's answer before Host.RunCommand.
 */
using System;
using System.IO;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using RevitStub;
using TimeCount;
using WelneVia;
using Xunit;
using Application = WelneVia.Application;
using ProjectInfo = WelneVia.ProjectInfo;
using RevitApplication = Autodesk.Revit.ApplicationServices.Application;

namespace RaldeRio.WelneVia.Tests
{
    [Collection("WelneVia.Application")]
    public class TimeCountTests
    {
        /// <summary>
        /// xUnit creates a new instance for every test, so each test gets a fresh folder and
        /// project id.
        /// </summary>
        readonly string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "timecount-" + Guid.NewGuid())).FullName;
        readonly string id = Guid.NewGuid().ToString();

        internal static RevitApplication StartHandlers()
        {
            var revit = new RevitApplication();
            // Handlers are attached here, so only documents opened through this revit instance
            // afterwards are tracked.
            AddInStart.BehindLicenceCheck(typeof(Application).Assembly, revit);
            return revit;
        }

        /// <summary>A model file with a .csinfo (tracking on, 15 idle minutes) and, when given, a .cstime.</summary>
        string Model(RevitApplication revit, DataFormat log = null)
        {
            string rvt = Path.Combine(dir, "house.rvt");
            File.WriteAllText(rvt, "<model title=\"house\"><element id=\"100\" class=\"Level\" category=\"OST_Levels\" name=\"Level 1\"><p bip=\"LEVEL_ELEV\" storage=\"Double\" value=\"0\" /></element></model>");
            var file = new Document(revit) { PathName = rvt };
            // delayTimeCounter is the idle gap in minutes, and the tests move the last change 40
            // minutes back to exceed it.
            ProjectInfo.SaveProjectInfo(new ProjectInfo { projectID = id, trackingEnabled = true, delayTimeCounter = 15 }, file);
            // The given log is saved beside the model, so opening the model picks it up.
            if (log != null) new RWData(file).Save(log);
            return rvt;
        }

        static void Change(Document doc)
        {
            using (var t = new Transaction(doc, "change"))
            {
                t.Start();
                // Setting LEVEL_ELEV inside a committed transaction is the change the tracker
                // counts.
                doc.GetElement(new ElementId(100)).get_Parameter(BuiltInParameter.LEVEL_ELEV).Set(DateTime.Now.Ticks % 1000);
                t.Commit();
            }
        }

        [Fact]
        public void Changes_AddTheTimeSinceTheLast_AskingPastTheIdleGap()
        {
            var revit = StartHandlers();
            var doc = revit.OpenDocumentFile(Model(revit));
            try
            {
                // Opening the model registered a log under its project id, with session 1 active.
                DataFormat log = Application.timerLog[id];
                Assert.Equal(1, log.activeSession);
                // Five minutes is under the 15-minute gap, so the change adds about 5 minutes
                // without asking. The upper bound of 5.5 leaves room for the test's own run time.
                log.lastDateChange = DateTime.Now.AddMinutes(-5);
                Change(doc);
                Assert.InRange(log.timeSpend.TotalMinutes, 5, 5.5);
                Assert.Equal(1, log.workingSessions[1].operationPerformed);

                Answers.Reset();
                // Forty minutes exceeds the gap, and answering No leaves the total at about 5
                // minutes while the question is logged.
                log.lastDateChange = DateTime.Now.AddMinutes(-40);
                Answers.Dialog(TaskDialogResult.No);
                Change(doc);
                Assert.InRange(log.timeSpend.TotalMinutes, 5, 5.5);
                Assert.Contains(Answers.Logged, l => l.Contains("more than 15 minutes"));

                // Answering Yes counts the gap, so session 1 reaches 5 + 40 = 45 minutes and a
                // second operation.
                log.lastDateChange = DateTime.Now.AddMinutes(-40);
                Answers.Dialog(TaskDialogResult.Yes);
                Change(doc);
                Assert.InRange(log.workingSessions[1].timeSpend.TotalMinutes, 45, 45.5);
                Assert.Equal(2, log.workingSessions[1].operationPerformed);
            }
            finally { doc.Close(); }
            // Closing the document removes its log from timerLog.
            Assert.False(Application.timerLog.ContainsKey(id));
        }

        [Fact]
        public void Save_WritesTheTimeLog_SaveAs_GivesTheCopyANewProjectId()
        {
            var revit = StartHandlers();
            string rvt = Model(revit);
            var doc = revit.OpenDocumentFile(rvt);
            try
            {
                Application.timerLog[id].timeSpend = TimeSpan.FromMinutes(30);
                doc.Save();
                // Save writes the .cstime file, whose first line is the Base64-encoded DataFormat,
                // so 30 minutes comes back as 30.
                var saved = (DataFormat)Code.Decode64(File.ReadAllLines(rvt + ".cstime")[0]);
                Assert.Equal(30, saved.timeSpend.TotalMinutes);

                string copy = Path.Combine(dir, "copy.rvt");
                DataFormat log = Application.timerLog[id];
                // SaveAs gives the open copy a new project id, while the original file on disk
                // keeps the old one. The same log object is re-keyed under the new id, the old key
                // is dropped, and the copy gets its own .cstime.
                doc.SaveAs(copy);
                string newId = ProjectInfo.ReadProjectInfo(doc).projectID;
                Assert.NotEqual(id, newId);
                Assert.Equal(id, ProjectInfo.ReadProjectInfo(new Document(revit) { PathName = rvt }).projectID);
                Assert.Same(log, Application.timerLog[newId]);
                Assert.False(Application.timerLog.ContainsKey(id));
                Assert.True(File.Exists(copy + ".cstime"));
            }
            finally { doc.Close(); Application.timerLog.Remove(id); }
        }

        [Fact]
        public void SaveAs_CopyClosed_TheOriginalOpensAgain()
        {
            var revit = StartHandlers();
            string rvt = Model(revit);
            var doc = revit.OpenDocumentFile(rvt);
            // Once the copy is closed, reopening the original file registers its unchanged id
            // again.
            doc.SaveAs(Path.Combine(dir, "copy.rvt"));
            doc.Close();
            var original = revit.OpenDocumentFile(rvt);
            try { Assert.True(Application.timerLog.ContainsKey(id)); }
            finally { original.Close(); }
        }

        [Fact]
        public void Timer_OnTrackedModel_ShowsItsSessions_AndSavesTheIdleMinutes()
        {
            var revit = StartHandlers();
            // The stored log holds 90 minutes over session 1 (60 minutes) and session 2 (30
            // minutes), which the form shows as "00:01:30:00".
            var old = new DataFormat { timeSpend = TimeSpan.FromMinutes(90), activeSession = 2 };
            old.workingSessions.Add(1, new SessionInfo { operationPerformed = 3, timeSpend = TimeSpan.FromMinutes(60), startWorkingTime = new DateTime(2026, 3, 1, 8, 0, 0) });
            old.workingSessions.Add(2, new SessionInfo { operationPerformed = 1, timeSpend = TimeSpan.FromMinutes(30), startWorkingTime = new DateTime(2026, 3, 2, 8, 0, 0) });
            var doc = revit.OpenDocumentFile(Model(revit, old));
            try
            {
                string total = null, idle = null; int rows = 0; bool enabled = false;
                // The form is read before it is edited. It shows tracking enabled and the 15 idle
                // minutes from project info, and entering 20 then clicking save writes 20 back.
                Forms.Answer("TimeDetail", f =>
                {
                    var d = (TimeDetail)f;
                    total = d.lblTotalTime.Text; rows = d.dataGridView.Rows.Count; enabled = d.cbEnabled.Checked; idle = d.txtTime.Text;
                    d.txtTime.Text = "20";
                    d.btSave.PerformClick();
                    d.Close();
                });
                Assert.Equal(Result.Succeeded, Host.RunCommand(new TimeCount.Timer(), doc));
                Assert.Equal("00:01:30:00", total);
                Assert.Equal(3, rows);
                Assert.True(enabled);
                Assert.Equal("15", idle);
                Assert.Equal(20, ProjectInfo.ReadProjectInfo(doc).delayTimeCounter);
            }
            finally { doc.Close(); }
        }

        [Fact]
        public void Timer_OnUntrackedModel_EnablingTrackingWritesProjectInfo()
        {
            // This puts the application in English settings before the form is shown.
            StartTests.Settings("00000409");
            var doc = Host.NewDocument(Path.Combine(dir, "new.rvt"));
            // An untracked model opens the form with tracking unchecked and the idle field at 10.
            // Checking the box and just closing the form still writes tracking on with 10 minutes.
            string idle = null; bool enabled = true;
            Forms.Answer("TimeDetail", f =>
            {
                var d = (TimeDetail)f;
                idle = d.txtTime.Text; enabled = d.cbEnabled.Checked;
                d.cbEnabled.Checked = true;
                d.Close();
            });
            Assert.Equal(Result.Succeeded, Host.RunCommand(new TimeCount.Timer(), doc));
            Assert.Equal("10", idle);
            Assert.False(enabled);
            var info = ProjectInfo.ReadProjectInfo(doc);
            Assert.True(info.trackingEnabled);
            Assert.Equal(10, info.delayTimeCounter);
            // Remove returning true shows that a log was registered under the new project id, and
            // removing it keeps later tests from seeing it.
            Assert.True(Application.timerLog.Remove(info.projectID));
        }

        [Fact]
        public void Read_ConvertsTheOlderTimeLogAndStartsTheNextSession()
        {
            var doc = Host.NewDocument(Path.Combine(dir, "old.rvt"));
            // The log is written in the older TimeCounter format with session 4 active. Read
            // converts it, copies session 4, and moves activeSession on to 5.
            var old = new TimeCounter.DataFormat { activeSession = 4 };
            old.workingSessions.Add(4, new TimeCounter.SessionInfo { operationPerformed = 9, timeSpend = TimeSpan.FromMinutes(12) });
            File.WriteAllText(doc.PathName + ".cstime", Code.Encode64(old));

            DataFormat df = new RWData(doc).Read();
            Assert.Equal(5, df.activeSession);
            Assert.Equal(9, df.workingSessions[4].operationPerformed);
            Assert.Equal(TimeSpan.FromMinutes(12), df.workingSessions[4].timeSpend);
        }
    }
}
