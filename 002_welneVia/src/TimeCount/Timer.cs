/*
 * Revit external command that shows the time-tracking dialog for the active document and reacts to
 * its buttons. Execute fills the localized form. When a .csinfo project-info file exists beside
 * the saved document, it also loads that project's log from Application.timerLog into the grid and
 * the total label. The handlers read and write project info on disk, create a project ID and log
 * on first enable, save the counter delay, and pass the log to RWData for CSV export. Each handler
 * relies on the document field that Execute sets before the form is shown.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.Windows.Forms;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using WelneVia;
using Application = WelneVia.Application;
using ProjectInfo = WelneVia.ProjectInfo;

namespace TimeCount
{
    [Regeneration(RegenerationOption.Manual)]
    [Transaction(TransactionMode.Manual)]

    public class Timer:IExternalCommand
    {
        /// <summary>
        /// Set by Execute on every run and read later by the event handlers while the dialog is
        /// open.
        /// </summary>
        public UIApplication uiApp;
        public UIDocument uiDoc;
        public Document document;
        public Autodesk.Revit.DB.View view;
        /// <summary>
        /// Static, so the main window handle is looked up once and shared by every later run of the
        /// command.
        /// </summary>
        static WindowHandle _hWndRevit = null;


        public Result Execute(ExternalCommandData commandData, ref string message, Autodesk.Revit.DB.ElementSet elements)
        {
            uiApp = commandData.Application;
            uiDoc = uiApp.ActiveUIDocument;
            document = uiDoc.Document;
            view = document.ActiveView;

            if (null == _hWndRevit)
            {
                // Revit's main window becomes the owner of the modal dialog, which keeps the
                // dialog in front of Revit.
                Process process = Process.GetCurrentProcess();
                IntPtr intPtr = process.MainWindowHandle;
                _hWndRevit = new WindowHandle(intPtr);
            }


            using (TimeDetail timeDetailForm = new TimeDetail())
            {
                // Every caption comes from the localization manager for the current culture,
                // looked up by a fixed resource key.
                timeDetailForm.Text = Application.LocalizationManager.GetString("Sledovani Casu DialogHeadLine", Application.currentCulture);
                timeDetailForm.lbl1.Text = Application.LocalizationManager.GetString("Sledovani casu form1", Application.currentCulture);
                timeDetailForm.lbl2.Text = Application.LocalizationManager.GetString("Sledovani casu form2", Application.currentCulture);
                timeDetailForm.lbl3.Text = Application.LocalizationManager.GetString("Sledovani casu form3", Application.currentCulture);
                timeDetailForm.lbl4.Text = Application.LocalizationManager.GetString("Sledovani casu form4", Application.currentCulture);
                timeDetailForm.btSave.Text = Application.LocalizationManager.GetString("Uložit", Application.currentCulture);
                timeDetailForm.btExpor.Text = Application.LocalizationManager.GetString("Sledovani casu form5", Application.currentCulture);
                timeDetailForm.dataGridView.Columns[0].HeaderText = Application.LocalizationManager.GetString("Sledovani casu grid1", Application.currentCulture);
                timeDetailForm.dataGridView.Columns[1].HeaderText = Application.LocalizationManager.GetString("Sledovani casu grid2", Application.currentCulture);
                timeDetailForm.dataGridView.Columns[2].HeaderText = Application.LocalizationManager.GetString("Sledovani casu grid3", Application.currentCulture);

                ToolTip tooltip = new ToolTip();
                tooltip.AutoPopDelay = 5000;
                tooltip.InitialDelay = 100;
                tooltip.ReshowDelay = 500;
                tooltip.SetToolTip(timeDetailForm.lblTotalTime, Application.LocalizationManager.GetString("Sledovani casu tooltip", Application.currentCulture));
                
                timeDetailForm.onSaveTime += f_onSaveTime;
                timeDetailForm.onViewExcel += f_onViewExcel;
                // Stays "0" when no log is loaded below.
                timeDetailForm.lblTotalTime.Text = "0";
                
                // Tracking data is loaded only for a saved document that already has its
                // project-info file. The project ID stored there is the key into
                // Application.timerLog.
                if(document.PathName != "" && System.IO.File.Exists(document.PathName + ".csinfo"))
                {
                    WelneVia.ProjectInfo info = ProjectInfo.ReadProjectInfo(document);

                    DataFormat df = Application.timerLog[info.projectID];
                    timeDetailForm.cbEnabled.Checked = info.trackingEnabled;
                    timeDetailForm.txtTime.Text = info.delayTimeCounter.ToString();
                    TimeSpan total = DataFormat.RoundToSecond(df.timeSpend);
                    // Formats the total as days:hours:minutes:seconds with at least two digits
                    // each; 1 day, 2 h, 3 min and 4 s gives "01:02:03:04", and 123 days shows as
                    // "123".
                    timeDetailForm.lblTotalTime.Text = total.Days.ToString("00")+ ":"+ total.Hours.ToString("00") + ":" + total.Minutes.ToString("00") + ":" + total.Seconds.ToString("00");
                    // Each grid row holds one session's start date and time, its duration from
                    // DataFormat.HoursText and its operation count. Unlike the CSV export,
                    // sessions with no time or operations are included.
                    DataTable dt = new DataTable();
                    dt.Columns.Add("startTime");
                    dt.Columns.Add("timeSpend");
                    dt.Columns.Add("operationPerformed");
                    foreach (var s in df.workingSessions)
                    {
                        DataRow r = dt.NewRow();
                        r["startTime"] = s.Value.startWorkingTime.ToShortDateString() + " " + s.Value.startWorkingTime.ToLongTimeString();
                        r["timeSpend"] = DataFormat.HoursText(DataFormat.RoundToSecond(s.Value.timeSpend));
                        r["operationPerformed"] = s.Value.operationPerformed.ToString();
                        dt.Rows.Add(r);
                    }
                    timeDetailForm.dataGridView.DataSource = dt;
                }
                else
                {
                    // Defaults for a document without project info; the delay of 10 matches what
                    // f_onEnabled stores when it creates project info.
                    timeDetailForm.txtTime.Text = "10";
                    timeDetailForm.cbEnabled.Checked = false;
                }
                // Subscribed only after cbEnabled.Checked is set above, so that setup cannot reach
                // f_onEnabled through this handler.
                timeDetailForm.onEnabled += f_onEnabled;

                // Blocks until the dialog closes, after which the using block disposes the form.
                // The command reports success whatever the user did.
                timeDetailForm.ShowDialog(_hWndRevit);       
            }
            return Result.Succeeded;
        }

        private void f_onEnabled(object sender, EventArgs e)
        {
            // The sender must be the checkbox, and its Checked value is the new tracking state.
            CheckBox checkBox = sender as CheckBox;
            // Project info is read from disk on every toggle, so a file created by an earlier
            // toggle is found here.
            WelneVia.ProjectInfo info = ProjectInfo.ReadProjectInfo(document);
            if (info != null)
            {
                info.trackingEnabled = checkBox.Checked;
                ProjectInfo.SaveProjectInfo(info, document);
                if (checkBox.Checked)
                {
                    DataFormat df = Application.timerLog[info.projectID];
                    // Switching tracking on restarts the log's last-change time from this moment.
                    df.lastDateChange = System.DateTime.Now;
                }
            }
            else
            {
                try
                {
                    // First enable for this document: a new GUID becomes the project ID, saved
                    // with a delay of 10. A matching log is registered in Application.timerLog
                    // with one empty session under key 1, which is also its activeSession.
                    WelneVia.ProjectInfo newInfo = new WelneVia.ProjectInfo();
                    newInfo.projectID = Guid.NewGuid().ToString();
                    newInfo.delayTimeCounter = 10;
                    newInfo.trackingEnabled = checkBox.Checked;
                    ProjectInfo.SaveProjectInfo(newInfo, document);


                    DataFormat newData = new DataFormat();
                    newData.lastDateChange = System.DateTime.Now;
                    newData.timeSpend = new TimeSpan(0, 0, 0, 0, 0);
                    newData.activeSession = 1;
                    SessionInfo sessionInfo = new SessionInfo();
                    sessionInfo.isNew = true;
                    sessionInfo.operationPerformed = 0;
                    sessionInfo.timeSpend = new TimeSpan(0, 0, 0);
                    sessionInfo.startWorkingTime = System.DateTime.Now;
                    newData.workingSessions.Add(newData.activeSession, sessionInfo);
                    Application.timerLog.Add(newInfo.projectID, newData);
                }
                catch
                {
                    // Any exception thrown while saving the project info or registering the log is
                    // reported in this message box and not retried.
                    System.Windows.Forms.MessageBox.Show("Unable to read Contoso project info. Check your permissions to write files to folder where to Revit project is located.");
                }
            }
        }

        private void f_onViewExcel(object sender, EventArgs e)
        {        
            RWData data = new RWData(document);
            WelneVia.ProjectInfo info = ProjectInfo.ReadProjectInfo(document);
            // Without project info there is no log to export, so the button does nothing.
            if (info != null)
            {
                DataFormat df = Application.timerLog[info.projectID];

                data.SaveExcel(df);
            }
        }

        private void f_onSaveTime(object sender, EventArgs e)
        {            
            // The sender must be the TimeDetail form, whose txtTime box holds the delay.
            TimeDetail timeDetailForm = sender as TimeDetail;

            WelneVia.ProjectInfo info = ProjectInfo.ReadProjectInfo(document);
            if (info != null)
            {
                // Int32.Parse throws on text that is not a whole number, such as "" or "1.5", and
                // nothing here catches it. The delay is saved and confirmed only when project info
                // exists.
                info.delayTimeCounter = Int32.Parse(timeDetailForm.txtTime.Text);
                ProjectInfo.SaveProjectInfo(info,document);
                TaskDialog td = new TaskDialog(Application.LocalizationManager.GetString("Sledovani Casu DialogHeadLine", Application.currentCulture));
                td.TitleAutoPrefix = false;
                td.MainInstruction = Application.LocalizationManager.GetString("Sledovani Casu Ulozit Nastaveni", Application.currentCulture);
                td.CommonButtons = TaskDialogCommonButtons.Ok;
                td.DefaultButton = TaskDialogResult.Ok;
                td.Show();
            }        
        }
    }
}
