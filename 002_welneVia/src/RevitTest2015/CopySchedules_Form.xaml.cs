/*
 * Exports the schedules ticked in a WPF list box to Excel workbooks through EPPlus, either into
 * one .xlsx chosen in a save dialog or into one .xlsx per schedule in a chosen folder. The caller
 * sets schedulesViewData and document, then calls initForm before showing the window. For each
 * ticked schedule, the export handler works inside a Revit transaction: it re-adds the
 * CS_SCHEDULEID and CS_SCHEDULETYPEID fields, writes each element's id and type id into those
 * parameters, and copies the body cells to a protected worksheet whose editable cells are unlocked
 * and filled. The other methods build a category set, convert tab-separated files into a workbook
 * and toggle every check box.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Structure;
using Autodesk.Revit.UI;
using Microsoft.Win32;
using OfficeOpenXml;
using WelneVia;
using Application = WelneVia.Application;

namespace RevitTest2015 {
    public partial class CopySchedules_Form : Window {
        /// <summary>
        /// Items bound to the list box. Each exposes Name, ID and IsChecked; the export loop reads
        /// them and the check-all box sets them.
        /// </summary>
        public ObservableCollection<SchedulesView> schedulesViewData;
        /// <summary>
        /// Revit document that owns the schedules. It must be set before export, because the
        /// transactions and element lookups use it.
        /// </summary>
        public Document document;

        public CopySchedules_Form () {
            InitializeComponent ();
        }

        /// <summary>
        /// Must run after schedulesViewData is assigned, because it binds that collection as the
        /// list's source. The Name sort changes the order of listBoxSchedules.Items, which is also
        /// the order in which schedules are exported.
        /// </summary>
        public void initForm () {
            listBoxSchedules.ItemsSource = schedulesViewData;
            listBoxSchedules.Items.SortDescriptions.Add ( new System.ComponentModel.SortDescription( "Name", System.ComponentModel.ListSortDirection.Ascending ) );
            Title = Application.LocalizationManager.GetString ( "copychedule form header", Application.currentCulture );
            cbCheckAll.Content = Application.LocalizationManager.GetString ( "copychedule vybratvse", Application.currentCulture );
            cbExportSingleFiles.Content = Application.LocalizationManager.GetString ( "copychedule samostne", Application.currentCulture );
        }

        private void btnExport_Click ( object sender, RoutedEventArgs e ) {
            if ( listBoxSchedules.Items.Count == 0 ) {
                return;
            }

            // Stops with a message unless at least one schedule is ticked, so no file or folder
            // dialog opens for an empty selection.
            bool check = false;
            foreach ( Object item in listBoxSchedules.Items ) {
                SchedulesView schItem = (SchedulesView) item;
                if ( schItem.IsChecked ) {
                    check = true;
                }
            }

            if ( !check ) {
                System.Windows.MessageBox.Show ( Application.LocalizationManager.GetString ( "copychedule error select", Application.currentCulture ) );
                return;
            }

            String resultFileName = "";
            String resultDir = "";
            ExcelPackage excel = null;

            // In combined mode one package is created here and saved only after the loop. In
            // single-file mode only a folder is chosen here, and a package is created for each
            // schedule.
            if ( cbExportSingleFiles.IsChecked == false ) {
                SaveFileDialog dlg = new SaveFileDialog () {
                    Title = Application.LocalizationManager.GetString ( "Copy schedules msgFile", Application.currentCulture ),
                    Filter = "excel (*.xlsx)|*.xlsx"
                };

                if ( dlg.ShowDialog () == true ) {
                    try {
                        // Deleting first makes the package start empty. File.Delete does nothing
                        // for a missing file, so reaching the catch means the file could not be
                        // removed, and the export stops before anything is written.
                        System.IO.File.Delete ( dlg.FileName );
                    } catch {
                        System.Windows.MessageBox.Show ( Application.LocalizationManager.GetString ( "CopySchedules soubor", Application.currentCulture ) + " " + dlg.FileName + " " + Application.LocalizationManager.GetString ( "CopySchedules soubor1", Application.currentCulture ), "Error" );
                        return;
                    }
                    resultFileName = dlg.FileName;
                    FileInfo newFile = new FileInfo ( dlg.FileName );
                    excel = new ExcelPackage ( newFile );
                } else {
                    return;
                }
            } else {
                System.Windows.Forms.FolderBrowserDialog dlg = new System.Windows.Forms.FolderBrowserDialog () {
                    Description = Application.LocalizationManager.GetString ( "CopySchedules Adresar", Application.currentCulture )
                };

                if ( dlg.ShowDialog () == System.Windows.Forms.DialogResult.OK ) {
                    resultDir = dlg.SelectedPath;
                } else {

                    return;
                }
            }


            List<string> csvList = new List<string> ();
            foreach ( Object item in listBoxSchedules.Items ) {
                SchedulesView schedule = (SchedulesView) item;
                if ( schedule.IsChecked ) {
                    // Each schedule gets its own transaction. It is committed and restarted
                    // halfway, and rolled back if the target file cannot be replaced or an element
                    // lacks the id parameters.
                    Autodesk.Revit.DB.Transaction t = new Autodesk.Revit.DB.Transaction ( document );
                    t.Start ( "X1" );

                    // The list item's ID is used as the schedule's element id.
                    ViewSchedule ss = document.GetElement ( new ElementId ( schedule.ID ) ) as ViewSchedule;

                    if ( cbExportSingleFiles.IsChecked == true ) {
                        // The file name comes from the schedule name; for example, folder Out and
                        // schedule Doors give Out\Doors.xlsx.
                        resultFileName = resultDir + "\\" + ss.Name + ".xlsx";
                        try {
                            System.IO.File.Delete ( resultFileName );
                        } catch {
                            System.Windows.MessageBox.Show ( Application.LocalizationManager.GetString ( "CopySchedules soubor", Application.currentCulture ) + " " + resultFileName + " " + Application.LocalizationManager.GetString ( "CopySchedules soubor1", Application.currentCulture ), "Error" );
                            t.RollBack ();
                            return;
                        }
                        FileInfo newFile = new FileInfo ( resultFileName );
                        excel = new ExcelPackage ( newFile );
                    }

                    // The sheet name joins the element id and the list name, so id 12345 and name
                    // Doors give 12345-Doors. Once protection is on, every cell stays locked
                    // unless it is unlocked further down.
                    ExcelWorksheet worksheet = excel.Workbook.Worksheets.Add ( ss.Id.IntegerValue.ToString () + "-" + schedule.Name );
                    worksheet.Protection.IsProtected = true;

                    List<int> hiddenColumns = new List<int> ();

                    int idColumn = 0;

                    // Collects the ids of fields whose names contain either marker. Removal waits
                    // until after this loop, because removing a field inside it would shift the
                    // indexes that GetField(c) walks.
                    int columns = ss.Definition.GetFieldCount ();
                    List<ScheduleFieldId> tmpDeletedField = new List<ScheduleFieldId> ();

                    for ( int c = 0; c < columns; c++ ) {
                        ScheduleField col = ss.Definition.GetField ( c );
                        string colName = col.GetName ();

                        if ( colName.Contains ( "CS_SCHEDULEID" ) || colName.Contains ( "CS_SCHEDULETYPEID" ) ) {
                            tmpDeletedField.Add ( col.FieldId );
                        }
                    }

                    //odstranime vsechny sloupce, ktere je nutne skryt
                    foreach ( ScheduleFieldId deletedField in tmpDeletedField ) {
                        ss.Definition.RemoveField ( deletedField );
                    }

                    //a pridame sloupce, ktere potrebujeme
                    IList<SchedulableField> scheduleFields = ss.Definition.GetSchedulableFields ();
                    // The marker fields are added again and visible during export, so their cells
                    // appear in the table data. Their indexes are recorded in hiddenColumns so
                    // they can be hidden once the sheet is written.
                    foreach ( SchedulableField scheduleField in scheduleFields ) {
                        string scName = scheduleField.GetName ( document );
                        if ( scName.Contains ( "CS_SCHEDULEID" ) || scName.Contains ( "CS_SCHEDULETYPEID" ) ) {
                            var fOrigId = ss.Definition.AddField ( scheduleField );
                            hiddenColumns.Add ( fOrigId.FieldIndex );
                        }
                    }

                    bool skipSchedule = false;

                    // Collector scoped to the schedule view, so it yields the elements the
                    // schedule lists. elFilterList keeps the first element seen for each category;
                    // it serves later as the sample for resolving a cell's parameter by category.
                    FilteredElementCollector collector = new FilteredElementCollector ( document, ss.Id );
                    List<Element> elFilterList = new List<Element> ();
                    foreach ( Element element in collector.ToElements () ) {
                        bool exists = false;
                        foreach ( Element sample in elFilterList ) {
                            if ( sample.Category != null ) {
                                if ( element.Category.Id == sample.Category.Id ) {
                                    exists = true;
                                }
                            }
                        }
                        if ( !exists ) {
                            elFilterList.Add ( element );
                        }

                        //na kazdy element se nasype id, aby se na importu dala dohledat instance nebo zarazel prvek hromadne
                        try {
                            // Writes the element id into CS_SCHEDULEID and the type id into
                            // CS_SCHEDULETYPEID. If a parameter is missing, get_Parameter returns
                            // null, Set throws, and the catch flags the whole schedule to be
                            // skipped.
                            Parameter fInstId = element.get_Parameter ( "CS_SCHEDULEID" );
                            fInstId.Set ( element.Id.IntegerValue );
                            fInstId = element.get_Parameter ( "CS_SCHEDULETYPEID" );
                            Element typeP = document.GetElement ( element.GetTypeId () );
                            if ( typeP != null ) {
                                fInstId.Set ( typeP.Id.IntegerValue );
                            }
                        } catch {
                            System.Windows.MessageBox.Show ( "Element \"" + element.Name + "\" from table \"" + ss.Name + "\" does not contain ID. Schedule cannot be imported back to Revit" );
                            skipSchedule = true;
                            break;
                        }
                    }

                    // The schedule is skipped and its field changes are undone.
                    if ( skipSchedule ) {
                        t.RollBack ();
                        continue;
                    }

                    // Committing here lets the table data read below see the new field layout and
                    // the written ids. The transaction is restarted so the marker fields can be
                    // hidden again at the end.
                    t.Commit ();
                    t.Start ();

                    TableData table = ss.GetTableData ();
                    TableSectionData sectionData = table.GetSectionData ( SectionType.Body );

                    // Row 1 holds "heading/fieldId" for each visible field in field order, e.g.
                    // "Width/5". Hidden fields are skipped, so column sheetColumn lines up with the body
                    // columns.
                    int sheetColumn = 1;
                    foreach ( ScheduleFieldId fieldId in ss.Definition.GetFieldOrder () ) {
                        ScheduleField field = ss.Definition.GetField ( fieldId );
                        if ( field.IsHidden ) {
                            continue;
                        }
                        worksheet.Cells[1, sheetColumn].Value = field.ColumnHeading + "/" + field.FieldId.IntegerValue.ToString ();
                        sheetColumn++;
                    }

                    // Row 1 holds only field markers, so it is hidden. Body cell (i, j) is written
                    // to sheet row i + 2 and column j + 1; for example, body cell (0, 0) lands in
                    // A2.
                    worksheet.Row ( 1 ).Hidden = true;
                    idColumn = -1;
                    // Walks the body section cell by cell. GetCellText returns display text, so
                    // the sheet holds formatted strings rather than typed values.
                    for ( int i = sectionData.FirstRowNumber; i < sectionData.NumberOfRows; i++ ) {
                        for ( int j = sectionData.FirstColumnNumber; j < sectionData.NumberOfColumns; j++ ) {
                            string cellText = ss.GetCellText ( SectionType.Body, i, j );
                            string idCellText = "";

                            if ( idColumn == -1 && cellText == "CS_SCHEDULEID" ) {
                                //v ramci radku se zjisti, jestli je to sloupec, ktery ma cislo prvku - to se zkontroluje podle nazvu parametru. pokud je, pak se ulozi jeho sloupcova pozice
                                //  v pripade, ze se uz index postupne zjistil (z predchozich radku) pak pri dalsich iteracich uz k tomu nedojde
                                idColumn = j;
                            }

                            // Any column with a cell containing CS_SCHEDULE, which covers both
                            // marker headings, is hidden on the sheet.
                            if ( cellText.Contains ( "CS_SCHEDULE" ) ) {
                                worksheet.Column ( j + 1 ).Hidden = true;
                            }

                            // Once idColumn is known, idCellText reads that column's text in the
                            // current row; before that it stays empty.
                            if ( idColumn != -1 ) idCellText = ss.GetCellText ( SectionType.Body, i, idColumn );

                            // The cell's category selects the sample element from elFilterList. A
                            // cell whose category matches no sample gets no parameter and stays
                            // locked.
                            ElementId categoryId = sectionData.GetCellCategoryId ( i, j );
                            Element sampleElement = null;
                            foreach ( Element sample in elFilterList ) {
                                if ( sample.Category == null ) {
                                    continue;
                                }
                                if ( sample.Category.Id == categoryId ) {
                                    sampleElement = sample;
                                    break;
                                }
                            }

                            Parameter param = null;

                            if ( sampleElement != null ) {
                                //komplikovane - kvuli spolecnym parametrum (parametru typu) musi nejprve zjistit, jestli *paramId* najde jako parametr instance, pokud ne, pak se teprve zkouma jako *paramId* parametr typu
                                param = CommandImportSchedule.getParam ( sampleElement, sectionData.GetCellParamId ( i, j ) );
                                if ( param == null ) {
                                    var tmpTypeEl = document.GetElement ( sampleElement.GetTypeId () );
                                    if ( tmpTypeEl != null ) {
                                        param = CommandImportSchedule.getParam ( tmpTypeEl, sectionData.GetCellParamId ( i, j ) );
                                    }
                                }
                            }

                            // A cell becomes editable only when its parameter is writable and is
                            // not an element id reference. The two marker parameters are forced
                            // back to locked even when writable.
                            bool markAsEditable = false;
                            if ( param != null ) {
                                string pName = param.Definition.Name;
                                if ( param.IsReadOnly == false && param.StorageType != StorageType.ElementId ) {
                                    worksheet.Cells[i + 2, j + 1].Style.Locked = false;
                                    markAsEditable = true;
                                }

                                if ( param.Definition.Name == "CS_SCHEDULEID" || param.Definition.Name == "CS_SCHEDULETYPEID" ) {
                                    worksheet.Cells[i + 2, j + 1].Style.Locked = true;
                                    markAsEditable = false;
                                }

                            }

                            if ( markAsEditable ) {
                                // Editable cells get a solid fill, so sheet users can see which
                                // values may be changed.
                                System.Drawing.Color colFromHex = System.Drawing.ColorTranslator.FromHtml ( "#C9FFA8" );
                                worksheet.Cells[i + 2, j + 1].Style.Fill.PatternType = OfficeOpenXml.Style.ExcelFillStyle.Solid;
                                worksheet.Cells[i + 2, j + 1].Style.Fill.BackgroundColor.SetColor ( colFromHex );
                            }

                            worksheet.Cells[i + 2, j + 1].Value = cellText;


                            // Merged ranges are rebuilt with the same +2 row and +1 column
                            // offsets. Every cell of a merged range repeats the merge, and the
                            // empty catch lets a failing repeat pass without stopping the export.
                            TableMergedCell mergedCell = sectionData.GetMergedCell ( i, j );
                            if ( mergedCell.Left != mergedCell.Right ) {
                                try {
                                    worksheet.Cells[i + 2, mergedCell.Left + 1, i + 2, mergedCell.Right + 1].Merge = true;
                                } catch {
                                }
                            }
                            if ( mergedCell.Top != mergedCell.Bottom ) {
                                try {
                                    worksheet.Cells[mergedCell.Top + 2, j + 1, mergedCell.Bottom + 2, j + 1].Merge = true;
                                } catch {
                                }
                            }

                        }
                    }
                    //skryti hodnot
                    foreach ( var hiddenColumn in hiddenColumns ) {
                        // Hides the re-added marker fields again by their recorded indexes. The
                        // schedule in Revit keeps its visible layout, and the elements keep the
                        // ids written above.
                        ss.Definition.GetField ( hiddenColumn ).IsHidden = true;
                    }

                    t.Commit ();

                    // In single-file mode each workbook is saved and disposed before the next
                    // schedule creates its own package.
                    if ( cbExportSingleFiles.IsChecked == true ) {
                        excel.Save ();
                        excel.Dispose ();
                    }




                }


            }



            // In combined mode the workbook is saved once, after all schedules. The form closes
            // whether or not any schedule was skipped.
            if ( cbExportSingleFiles.IsChecked == false ) {
                excel.Save ();
                excel.Dispose ();
            }

            Close ();
        }

        /// <summary>
        /// Returns a new category set holding the document category whose Id equals catID, or an
        /// empty set when none matches.
        /// </summary>
        public CategorySet getCatSet ( ElementId catID ) {
            CategorySet catNew = document.Application.Create.NewCategorySet ();
            foreach ( Category item in document.Settings.Categories ) {
                if ( item.Id == catID ) {
                    catNew.Insert ( item );
                }
            }
            return catNew;
        }

        /// <summary>
        /// Asks for a target .xlsx, then copies each tab-separated file into its own sheet named
        /// after that file. The first and last character of every field is dropped, so a quoted
        /// "Width" becomes Width, and each source file is deleted after it is copied.
        /// </summary>
        public void converCSVtoXLS ( List<string> files ) {
            string d = "excel soubor (*.xlsx)|*.xlsx";
            SaveFileDialog dlgOpenFile = new SaveFileDialog ();
            dlgOpenFile.Title = "Zadejte název souboru do kterého proběhne export";
            dlgOpenFile.Filter = d;

            if ( dlgOpenFile.ShowDialog () == true ) {
                try {
                    System.IO.File.Delete ( dlgOpenFile.FileName );
                } catch {


                    System.Windows.MessageBox.Show ( "Soubor " + dlgOpenFile.FileName + " je používán", "Chyba" );
                    return;
                }

                FileInfo newFile = new FileInfo ( dlgOpenFile.FileName );
                ExcelPackage package = new ExcelPackage ( newFile );

                foreach ( string item in files ) {
                    ExcelWorksheet worksheet = package.Workbook.Worksheets.Add ( System.IO.Path.GetFileNameWithoutExtension ( item ) );

                    List<List<string>> csvRadky = readCsv ( item );
                    for ( int i = 0; i < csvRadky.Count; i++ ) {
                        List<string> radek = csvRadky[i];
                        for ( int j = 0; j < radek.Count; j++ ) {
                            worksheet.Cells[i + 1, j + 1].Value = radek[j].Substring ( 1, radek[j].Length - 2 );
                        }
                    }

                    System.IO.File.Delete ( item );
                }

                package.Save ();
                package.Dispose ();
            }
        }

        /// <summary>
        /// Splits each line on tabs only, with no quoting rules, so a tab inside a field splits it.
        /// An empty file gives an empty list.
        /// </summary>
        public List<List<string>> readCsv ( string fileName ) {
            string[] lines = System.IO.File.ReadAllLines ( fileName );
            List<List<string>> listLines = new List<List<string>> ();
            foreach ( string line in lines ) {
                List<string> fields = line.Split ( '\t' ).ToList ();
                listLines.Add ( fields );
            }
            return listLines;
        }

        /// <summary>
        /// Sets every item's IsChecked to the check-all box's state. The Unchecked handler calls
        /// this as well, so one method serves both directions.
        /// </summary>
        private void cbCheckAll_Checked ( object sender, RoutedEventArgs e ) {
            listBoxSchedules.BeginInit ();
            foreach ( SchedulesView item in listBoxSchedules.Items ) {
                item.IsChecked = (bool) cbCheckAll.IsChecked;
            }
            listBoxSchedules.EndInit ();
        }

        private void cbCheckAll_Unchecked ( object sender, RoutedEventArgs e ) {
            cbCheckAll_Checked ( sender, e );
        }

        private void btnHelp_Click ( object sender, RoutedEventArgs e ) {
            // Opens the help page at its ImportSchedule anchor through the shell's default handler
            // for the URL.
            String url = Application.HelpURL + "#ImportSchedule";
            System.Diagnostics.Process.Start ( url );
        }
    }
}
