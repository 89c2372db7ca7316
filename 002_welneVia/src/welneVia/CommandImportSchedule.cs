/*
 * Imports values from an .xlsx workbook back into Revit schedules. Each worksheet is matched to a
 * ViewSchedule by the element id before the first '-' in its name. The first cell containing
 * CS_SCHEDULEID gives both the header row and the element-id column, and each other header names a
 * schedule field by the id after its last '/'. For each field column, updateValueParam walks the
 * data rows and finds the element through its id, its type id or an original id, checked against
 * the category of the matching schedule body cell. It then passes the text to setParameter, which
 * converts units and writes only changed values. Everything runs in one transaction, and rows that
 * throw are gathered in notImported and reported once.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Reflection;

using Autodesk.Revit;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;

using System.Windows;

using System.Windows.Forms;

using OfficeOpenXml;

using System.IO;

namespace WelneVia
{
    [Transaction(TransactionMode.Manual)]
    [Regeneration(RegenerationOption.Manual)]
    public class CommandImportSchedule : IExternalCommand
    {
        /// <summary>
        /// Filled at the start of Execute. findScheduleView and updateValueParam read doc, so they
        /// work only after that.
        /// </summary>
        public UIApplication uiApp;
        public UIDocument uiDoc;
        public Autodesk.Revit.DB.Document doc;
        public Autodesk.Revit.DB.View view;
        // "sheet: row" of each row that could not be written, named to the user at the end.
        private List<string> notImported = new List<string>();
        /// <summary>
        /// The whole import runs in one transaction. Sheets that cannot be matched are skipped with
        /// a message, rows that cannot be written are named in one message, and the changes from
        /// all other sheets and rows are committed together.
        /// </summary>
        public Result Execute(ExternalCommandData commandData, ref string message, Autodesk.Revit.DB.ElementSet elements)
        {

            this.uiApp = commandData.Application;
            this.uiDoc = this.uiApp.ActiveUIDocument;
            this.doc = this.uiDoc.Document;
            this.view = this.doc.ActiveView;
            string Filter = "excel soubor (*.xlsx)|*.xlsx";
            System.Windows.Forms.OpenFileDialog ofd = new System.Windows.Forms.OpenFileDialog();
            ofd.Filter = Filter;
            // Cancelling the file dialog returns Cancelled before any transaction is started.
            if (ofd.ShowDialog() != System.Windows.Forms.DialogResult.OK)
            {
                return Result.Cancelled;
            }



            Transaction trs = new Transaction(doc);
            trs.Start("schedule update");

            // The package is opened inside the transaction, so an unreadable file rolls back an
            // empty transaction and returns Failed.
            ExcelPackage excelPackage = null;
            try
            {
                FileInfo fileInfo = new FileInfo(ofd.FileName);
                excelPackage = new ExcelPackage(fileInfo);
            }
            catch
            {
                System.Windows.Forms.MessageBox.Show(Application.LocalizationManager.GetString("ImportSchedule fileopen", Application.currentCulture));
                trs.RollBack();
                return Result.Failed;
            }

            foreach (ExcelWorksheet currentSheet in excelPackage.Workbook.Worksheets)
            {
                // A sheet named for example "412345-Doors" is looked up as schedule id 412345. A
                // missing or non-matching prefix skips the sheet with a message.
                ViewSchedule viewCS = findScheduleView(currentSheet.Name);
                if (viewCS == null)
                {
                    System.Windows.Forms.MessageBox.Show(Application.LocalizationManager.GetString("ImportSchedule msgTabulka", Application.currentCulture) + " " + currentSheet.Name + " " + Application.LocalizationManager.GetString("ImportSchedule msgTabulka1", Application.currentCulture));
                    continue;
                }
                int[] id = getColumnID(currentSheet);
                int headerRow = id[0];
                int columnID = id[1];
                // getColumnID returns -1 for both values together when no marker cell is found, so
                // either test ends this sheet.
                if (headerRow == -1)
                {
                    System.Windows.Forms.MessageBox.Show("Unable to import table " + currentSheet.Name);
                    continue;
                }
                if (columnID == -1)
                {
                    System.Windows.Forms.MessageBox.Show("Unable to import table " + currentSheet.Name);
                    continue;
                }
                // Keys are 1-based sheet column numbers. updateValueParam uses them to read cells
                // and, minus one, as the body column index.
                Dictionary<int, string> columnNames = getColumnNames(currentSheet, headerRow);
                TableData schedulTableData = viewCS.GetTableData();
                // Only the body section is read; its cells supply the category each written value
                // must match.
                TableSectionData tableSectionData = schedulTableData.GetSectionData(SectionType.Body);

                foreach (KeyValuePair<int, string> currentColumn in columnNames)
                {
                    // The id columns carry no schedule field and are read only as keys by
                    // updateValueParam. Contains also skips any header that merely includes these
                    // names.
                    if (currentColumn.Value.Contains("CS_SCHEDULEID"))
                    {
                        continue;
                    }
                    if (currentColumn.Value.Contains("CS_SCHEDULETYPEID"))
                    {
                        continue;
                    }
                    // A header must look like "Name/3", where the part after the last '/' is the
                    // ScheduleFieldId. A header with a non-numeric id throws out of Execute.
                    ScheduleField scheduleField = viewCS.Definition.GetField(new ScheduleFieldId(int.Parse(currentColumn.Value.Split('/').Last())));
                    if (scheduleField == null)
                    {
                        continue;
                    }
                    // A field whose ParameterId is the invalid id (-1) is not backed by a
                    // parameter, so only a message is shown and no value is written.
                    if (scheduleField.ParameterId.IntegerValue != -1)
                    {
                        
                        // Data rows start right after the header row. The element-id column found
                        // earlier and the body section are passed along.
                        updateValueParam(viewCS, currentColumn, currentSheet, headerRow + 1, scheduleField.ParameterId, columnID, tableSectionData);
                    }
                    else
                    {
                        System.Windows.Forms.MessageBox.Show("neni nastaven parametr id - hlasit");
                    }
                }

            }
            // Distinct matters because a row is added once per failing column, so row 12 failing
            // in three columns is listed once. The transaction is committed even when rows failed,
            // which keeps every value that was written.
            excelPackage.Dispose();
            if (notImported.Count > 0)
            {
                System.Windows.Forms.MessageBox.Show("Unable to import rows " + string.Join(", ", notImported.Distinct()));
            }
            trs.Commit();
            return Result.Succeeded;
        }


        /// <summary>
        /// Linear search by column heading. It returns the first field whose heading equals Name
        /// exactly, or null.
        /// </summary>
        public ScheduleField getScheduleField(ViewSchedule vs, string Name)
        {
            for (int i = 0; i < vs.Definition.GetFieldCount(); i++)
            {
                ScheduleField sf = vs.Definition.GetField(i);
                if (sf.ColumnHeading == Name)
                {
                    return sf;
                }
            }
            return null;
        }

        /// <summary>
        /// Walks the data rows from startRow until a cell read throws or row 100000 is reached.
        /// Empty value cells are skipped. The columnID column holds the element id, columnID+1 the
        /// type id and columnID+2 an optional original element id. Any exception inside a row skips
        /// only that row, which is added to notImported.
        /// </summary>
        private void updateValueParam(ViewSchedule vs, KeyValuePair<int, string> column, ExcelWorksheet sheet, int startRow, ElementId paramID, int columnID, TableSectionData tsd)
        {
            // Only the emptiness test sits in this try, so an exception here ends the sheet. An
            // exception in the second try skips only that row.
            for (int i = startRow; i < 100000; i++)
            {
                try
                {
                    if (sheet.Cells[i, column.Key].Value == null)
                    {
                        continue;
                    }
                }
                catch
                {
                    break;
                }
                try
                {
                    string newValue = sheet.Cells[i, column.Key].Value.ToString();
                    // The id and type-id cells must hold values. A null there throws, and the row
                    // lands in notImported.
                    string id = (sheet.Cells[i, columnID].Value).ToString();
                    // A heading row of the schedule's body holds no element.
                    if (id.Contains("CS_SCHEDULEID"))
                    {
                        continue;
                    }
                    string elementTypeID = sheet.Cells[i, columnID + 1].Value.ToString();
                    string originalElementID = "-1";
                    // originalElementID stays "-1" when its cell is empty. The fallbacks that use
                    // it sit in empty catches, so a failed lookup there only leaves foundParam
                    // null.
                    if (sheet.Cells[i, columnID + 2].Value != null)
                    {
                        originalElementID = sheet.Cells[i, columnID + 2].Value.ToString();
                    }
                    // Sheet row and column map to body cell indices by subtracting 2 and 1.
                    // Example: a value at sheet row 5, column 4 is checked against body cell (3,
                    // 3).
                    ElementId cat = tsd.GetCellCategoryId(i - 2, column.Key - 1);

                    Parameter foundParam = null;

                    if (id == "" && elementTypeID == "")
                    {
                        continue;
                    }
                    // Instance path: if the element's category matches the cell, its own parameter
                    // is used. Otherwise the type element is searched, and then that type's own
                    // type.
                    if (id != "")
                    {
                        // A non-numeric id, or an id with no element, throws, and the row is
                        // recorded as not imported.
                        Element el = doc.GetElement(new ElementId(int.Parse(id)));
                        if (el.Category.Id == cat)
                        {
                            foundParam = getParam(el, paramID);
                            if (foundParam == null)
                            {
                                Element type = doc.GetElement(el.GetTypeId());
                                foundParam = getParamElementOrType(type, paramID, doc);
                            }
                        }
                        else
                        {
                            // On a category mismatch, the element in the original-id column is
                            // tried instead, and only its own parameters are searched.
                            try
                            {
                                Element originalElement = doc.GetElement(new ElementId(int.Parse(originalElementID)));
                                if (originalElement.Category.Id == cat)
                                {
                                    foundParam = getParam(originalElement, paramID);
                                }
                            }
                            catch
                            {

                            }
                        }
                    }
                    else if (elementTypeID != "")
                    {

                        // Type path: every element of the cell's category whose type id equals
                        // elementTypeID is written directly. Example: type id 2001 with three
                        // matching instances writes all three, then the type element itself is
                        // considered below.
                        FilteredElementCollector familyTypes = new FilteredElementCollector(doc);
                        ElementCategoryFilter filterCategory = new ElementCategoryFilter(cat);


                        List<Element> allInstances = familyTypes.WherePasses(filterCategory).ToElements().ToList();
                        List<Element> toUpdate = allInstances.Where(p1 => p1.GetTypeId() == new ElementId(int.Parse(elementTypeID))).ToList();




                        foreach (Element instance in toUpdate)
                        {
                            if (instance.Category.Id == cat)
                            {
                                foundParam = getParam(instance, paramID);
                                if (foundParam != null)
                                {
                                    setParameter(foundParam, newValue);
                                }
                            }
                        }

                        // The type element is written at the end only if it is in the cell's
                        // category and has the parameter. Otherwise the original-id fallback
                        // applies, as in the instance path.
                        Element el = doc.GetElement(new ElementId(int.Parse(elementTypeID)));
                        if (el.Category.Id == cat)
                        {
                            foundParam = getParam(el, paramID);
                        }
                        else
                        {
                            try
                            {
                                Element originalElement = doc.GetElement(new ElementId(int.Parse(originalElementID)));
                                if (originalElement.Category.Id == cat)
                                {
                                    foundParam = getParam(originalElement, paramID);
                                }
                            }
                            catch
                            {

                            }
                        }
                    }
                    // At most one parameter is written here. In the type path the matching
                    // instances were already written by the loop above.
                    if (foundParam != null)
                    {
                        setParameter(foundParam, newValue);
                    }
                    
                }
                catch
                {
                    notImported.Add(sheet.Name + ": " + i);
                }
            }


        }

        /// <summary>
        /// Doubles are parsed with the current culture and converted from the parameter's display
        /// unit to internal units, so "1000" on a millimetre parameter becomes about 3.2808 feet. A
        /// double is written only when it differs by more than 1e-7, and integers and strings only
        /// when they differ at all; other storage types are left unchanged. A parse failure throws
        /// to updateValueParam, which records the row.
        /// </summary>
        public void setParameter(Parameter p, string newValue)
        {
            if (p.StorageType == StorageType.Double)
            {
                double newdoubleValue = UnitUtils.ConvertToInternalUnits(double.Parse(newValue), p.DisplayUnitType);

                if ((p.AsDouble() - (newdoubleValue)) > 0.0000001 || (p.AsDouble() - (newdoubleValue)) < -0.0000001)
                {
                    p.Set(newdoubleValue);
                }



            }
            else if (p.StorageType == StorageType.Integer)
            {
                if (p.AsInteger() != int.Parse(newValue))
                {
                    p.Set(int.Parse(newValue));
                }

            }
            else if ((p.StorageType == StorageType.String))
            {
                if (p.AsString() != (newValue))
                {
                    p.Set((newValue));
                }
            }
        }

        /// <summary>
        /// Matches on parameter id and returns the first match or null. Only the element's own
        /// parameter set is searched.
        /// </summary>
        public static Parameter getParam(Element el, ElementId paramID)
        {
            foreach (Parameter p in el.Parameters)
            {
                if (p.Id == paramID)
                {
                    return p;
                }

            }
            return null;
        }
        /// <summary>
        /// Searches el first, then the element named by el.GetTypeId(). Returns null when neither
        /// has the parameter.
        /// </summary>
        public static Parameter getParamElementOrType(Element el, ElementId paramID, Document doc)
        {
            foreach (Parameter p in el.Parameters)
            {
                if (p.Id == paramID)
                {
                    return p;
                }

            }
            Element type = doc.GetElement(el.GetTypeId());
            if (type != null)
            {
                foreach (Parameter p in type.Parameters)
                {
                    if (p.Id == paramID)
                    {
                        return p;
                    }

                }
            }
            return null;
        }

        /// <summary>
        /// The part of the sheet name before the first '-' must equal the schedule's integer id
        /// written as text, and a name with no '-' is compared whole. First() throws when nothing
        /// matches, and the catch turns that into null.
        /// </summary>
        public ViewSchedule findScheduleView(string name)
        {
            
            FilteredElementCollector viewCollector = new FilteredElementCollector(doc);
            ElementClassFilter viewFilter = new
                        ElementClassFilter(typeof(ViewSchedule));

            try
            {
                string id = name.Split('-')[0];
                return viewCollector.WherePasses(viewFilter).OfType<ViewSchedule>().Where(p => p.Id.IntegerValue.ToString() == id).First();

            }
            catch
            {
                return null;
            }


        }

        /// <summary>
        /// Reads header cells left to right from column 1 and stops at the first empty cell or
        /// after column 999. Columns after a gap are therefore not imported.
        /// </summary>
        public Dictionary<int, string> getColumnNames(ExcelWorksheet sheet, int rowColumnHeadersID)
        {


            Dictionary<int, string> columnNames = new Dictionary<int, string>();
            for (int i = 1; i < 1000; i++)
            {
                if (sheet.Cells[rowColumnHeadersID, i].Value == null)
                {
                    break;
                }
                string value = sheet.Cells[rowColumnHeadersID, i].Value.ToString();
                columnNames.Add(i, value);
            }
            return columnNames;

        }


        /// <summary>
        /// Scans rows 1 to 99999, each from column 1 to its first empty cell, and returns {row,
        /// column} of the first cell containing CS_SCHEDULEID. A row whose first cell is empty is
        /// passed over. Example: the marker in C4 with A4 and B4 filled gives {4, 3}; no match
        /// gives {-1, -1}.
        /// </summary>
        public int[] getColumnID(ExcelWorksheet sheet)
        {
            for (int i = 1; i < 100000; i++)
            {
                for (int j = 1; j < 1000; j++)
                {
                    if (sheet.Cells[i, j].Value == null)
                    {
                        break;
                    }
                    if (sheet.Cells[i, j].Value.ToString().Contains("CS_SCHEDULEID"))
                    {
                        return new[] { i, j };
                    }
                }
            }
            return new[] { -1, -1 };
        }


    }
}
