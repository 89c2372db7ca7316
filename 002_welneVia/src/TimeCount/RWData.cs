/*
 * Persists a document's time-tracking log next to the Revit file and exports it for viewing. Save
 * writes the log as a single line produced by Code.Encode64 to the document path plus ".cstime".
 * Read decodes that line back, converts a log in the older TimeCounter format when it finds one,
 * and counts each load as a new session. SaveExcel writes the sessions to a CSV file in the temp
 * folder and opens it with the program Windows associates with .csv files.
 */
using System;
using System.IO;
using Autodesk.Revit.DB;
using WelneVia;

namespace TimeCount
{
    public class RWData
    {
        /// <summary>
        /// Revit document whose PathName locates the side files; an unsaved document has an empty
        /// PathName, so the .cstime path becomes just the extension.
        /// </summary>
        public Document doc;

        public RWData(Document doc)
        {
            this.doc = doc;
        }

        public void Save(DataFormat df)
        {

            // Deleting the file first and then opening it in append mode leaves exactly one line
            // in it, and Read only takes in that first line.
            var path = doc.PathName + ".cstime";
            if (File.Exists(path))
            {
                File.Delete(path);
            }
            using (StreamWriter sw = new StreamWriter(path, true))
            {
                    sw.WriteLine(Code.Encode64(df));
            }
        }

        /// <summary>
        /// Save all tracked sessions to new csv file.
        /// </summary>
        /// <param name="df">Time tracking</param>
        public void SaveExcel(DataFormat df)
        {
            // The culture's list separator (for example "," in en-US, ";" in many European
            // cultures) is what a spreadsheet program on the same machine expects between columns.
            string separator = System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator;
            string revitFileName = Path.GetFileName(doc.PathName);
            if (revitFileName == "")
            {
                revitFileName = "temp.rvt";
            }
            string tempPath = Path.GetTempPath();
            var csvPath = tempPath + revitFileName + ".csv";
            // The end of this method marks the file read-only, and File.Delete fails on read-only
            // files, so the attribute is cleared before deleting.
            if (File.Exists(csvPath))
            {
                File.SetAttributes(csvPath, FileAttributes.Normal);
                File.Delete(csvPath);
            }
            using (StreamWriter sw = new StreamWriter(csvPath))
            {
                sw.WriteLine("Start Time" + separator + "Spent Time" + separator + "Operations Performed"+ separator +"User" + separator + "FileName");
                int n = 0;
                foreach (var session in df.workingSessions)
                {
                    // Sessions with no recorded seconds or no operations are left out of the
                    // export.
                    if (session.Value.timeSpend.TotalSeconds != 0 && session.Value.operationPerformed != 0)
                    {
                        string time = DataFormat.HoursText(DataFormat.RoundToSecond(session.Value.timeSpend));
                        sw.WriteLine(session.Value.startWorkingTime.ToShortDateString() + " " + session.Value.startWorkingTime.ToLongTimeString() + separator + time + separator + session.Value.operationPerformed+ separator + doc.Application.Username+ separator+ doc.PathName);
                        n++;
                        // When Application.isDemo is set, writing stops after the third exported
                        // row.
                        if (n == 3 && Application.isDemo) break;
                    }
                }
            }
            File.SetAttributes(csvPath, FileAttributes.ReadOnly);
            System.Diagnostics.Process.Start(csvPath);
        }

        public DataFormat Read()
        {
            DataFormat df = new DataFormat();
            df.timeSpend = new TimeSpan(0, 0, 0);
            df.lastDateChange = DateTime.Now;
            var path = doc.PathName + ".cstime";
            if (File.Exists(path))
            {
                using (StreamReader reader = new StreamReader(path))
                {
                    Object decoded = Code.Decode64(reader.ReadLine());

                    if (decoded is DataFormat)
                    {
                        df = decoded as DataFormat;
                    }
                    else if (decoded is TimeCounter.DataFormat) //load old file
                    {

                        // A log in the older TimeCounter.DataFormat is copied field by field into
                        // the new types; its total timeSpend is not copied, so it stays at the
                        // zero set above.
                        TimeCounter.DataFormat oldDf = decoded as TimeCounter.DataFormat;
                        df.activeSession = oldDf.activeSession;
                        df.lastDateChange = oldDf.lastDateChange;

                        foreach (var item in oldDf.workingSessions)
                        {
                            SessionInfo info = new SessionInfo();
                            info.startWorkingTime = item.Value.startWorkingTime;
                            info.isNew = item.Value.isNew;
                            info.operationPerformed = item.Value.operationPerformed;
                            info.timeSpend = item.Value.timeSpend;
                            df.workingSessions.Add(item.Key, info);
                        }
                    }
                }
                // Every load of an existing file counts as a new session, so a stored
                // activeSession of 4 comes back as 5, while a missing file yields 1. A decoded
                // object of neither type leaves the defaults built above.
                df.lastDateChange = DateTime.Now;
                df.activeSession++;
                return df;
            }
            else
            {
                df.activeSession = 1;
            }
            
            return df;
        }

    }
}
