/*
 * Sets up schedule copying in Revit. Execute first adds two integer instance project parameters,
 * CS_SCHEDULEID and CS_SCHEDULETYPEID, to every category that allows bound parameters, inside one
 * transaction that is rolled back on any exception. After committing, it collects each
 * non-template ViewSchedule into a SchedulesView row holding its id, its name and an unchecked
 * flag. It then hands those rows and the document to CopySchedules_Form as a modal dialog.
 * RawCreateProjectParameter creates each definition in a throwaway shared parameter file and binds
 * it only when the document has no parameter of that name yet. The schedule import command in this
 * document uses these two names to find its id column.
 */
#region Namespaces

using System;
using Autodesk.Revit;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using System.ComponentModel;

using System.Windows.Controls;
using System.Windows;
using System.Collections.ObjectModel;
using System.Windows.Input;



using System.Windows.Controls.Primitives;
using System.IO;



#endregion

namespace RevitTest2015
{
    [Transaction(TransactionMode.Manual)]
    [Regeneration( RegenerationOption.Manual )]
    class CommandCopySchedules : IExternalCommand
    {
        /// <summary>
        /// Set from commandData at the start of Execute, and nothing else here assigns them, so
        /// they are meaningful only after Execute has begun.
        /// </summary>
        public UIApplication uiApp;
        public UIDocument uidoc;
        public Autodesk.Revit.DB.Document document;
        public Autodesk.Revit.DB.View view;
        public Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
            this.uiApp = commandData.Application;
            this.uidoc = this.uiApp.ActiveUIDocument;
            this.document = this.uidoc.Document;
            this.view = this.document.ActiveView;

            ViewScheduleExportOptions viewScheduleExportOptions = new
            ViewScheduleExportOptions();
            viewScheduleExportOptions.ColumnHeaders = ExportColumnHeaders.MultipleRows;
            viewScheduleExportOptions.FieldDelimiter = "\t";
            viewScheduleExportOptions.HeadersFootersBlanks = true;
            viewScheduleExportOptions.TextQualifier = ExportTextQualifier.DoubleQuote ;





            // The collector and class filter are only run in the loop below, after the parameter
            // transaction has been committed.
            FilteredElementCollector filteredElementCollector = new
            FilteredElementCollector(document);
            ElementClassFilter elementClassFilter = new
                        ElementClassFilter(typeof(ViewSchedule));


            // Changing ParameterBindings needs an open transaction. One transaction covers both
            // parameters, so either both are added or, on an exception, neither is.
            Transaction trs = new Transaction(document);
            trs.Start("X1");

            ObservableCollection<SchedulesView> schedulesViewData = new ObservableCollection<SchedulesView>();

            try
            {
                CategorySet myBindingCategories = document.Application.Create.NewCategorySet();

                // Only categories that report AllowsBoundParameters go into the set passed to both
                // bindings.
                foreach (Category c in document.Settings.Categories)
                {
                    if (c.AllowsBoundParameters) myBindingCategories.Insert(c);
                }

                // Integer, visible, instance-bound (last argument true) and placed under Identity
                // Data. Running the command again adds no second copy, because
                // RawCreateProjectParameter skips names that are already bound.
                RawCreateProjectParameter(document.Application, "CS_SCHEDULEID",
                                 ParameterType.Integer, true, myBindingCategories,
                                 BuiltInParameterGroup.PG_IDENTITY_DATA, true);

                RawCreateProjectParameter(document.Application, "CS_SCHEDULETYPEID",
                                 ParameterType.Integer, true, myBindingCategories,
                                 BuiltInParameterGroup.PG_IDENTITY_DATA, true);


            }


            catch
            {
                // The bare catch turns any failure, such as a temp file or binding error, into
                // Result.Failed with nothing committed and no message shown.
                trs.RollBack();
                return Result.Failed;    
            }


            trs.Commit();


            foreach (Element curElement in filteredElementCollector.WherePasses
                (elementClassFilter).ToElements())
			//From the collected elements you extract the schedules 
            //and process them.
            {
                // Templates are skipped, so only real schedules reach the dialog.
                if (curElement is ViewSchedule)
                {
                    if ((curElement as ViewSchedule).IsTemplate == true)
                    {
                        //  The schedule is a template.
                        continue;
                    }

                    ViewSchedule viewSchedule = curElement as ViewSchedule;
                    Element eleCategory = document.GetElement(viewSchedule.Definition.CategoryId);
                    if (eleCategory != null)
                    {
                        string viewCategoryName = eleCategory.Name;
                        System.Windows.MessageBox.Show(viewCategoryName);
                    }

                    SchedulesView schedulesView = new SchedulesView();
                    // The dialog row identifies the schedule by its integer element id.
                    schedulesView.ID = curElement.Id.IntegerValue;

                    schedulesView.Name = curElement.Name;

                    schedulesView.IsChecked = false;
                    schedulesViewData.Add(schedulesView);
                }
            }



            // The data and the document must be assigned before initForm, which runs before
            // ShowDialog. Execute reports Succeeded whatever the dialog outcome is.
            CopySchedules_Form form = new CopySchedules_Form();
            form.schedulesViewData = schedulesViewData;
            form.document = document;
            form.initForm();
            form.ShowDialog();
            





            return Result.Succeeded;
        }



        /// <summary>
        /// Needs a shared parameter file already configured in the application and throws
        /// otherwise. It adds a group named defGroup and a definition to that file, binds the
        /// definition to cats by type or, when inst is true, by instance, and inserts it into the
        /// active document. It does not look for an existing binding of the same name.
        /// </summary>
        public static void RawCreateProjectParameterFromNewSharedParameter(Autodesk.Revit.ApplicationServices.Application app, 
                                string defGroup,
                                string name,
                                ParameterType type,
                                bool visible,
                                CategorySet cats,
                                BuiltInParameterGroup paramGroup,
                                bool inst)
        {
            Autodesk.Revit.DB.DefinitionFile sfile = app.OpenSharedParameterFile();
            if (sfile == null) throw new Exception("No SharedParameter File!");

         

            DefinitionGroup myDefinitionGroup = app.OpenSharedParameterFile().Groups.Create(defGroup);

            Definition myDefinition = myDefinitionGroup.Definitions.Create(name, type, visible);

            Binding myBinding = app.Create.NewTypeBinding(cats);
            if (inst) myBinding = app.Create.NewInstanceBinding(cats);

            BindingMap currentMap =  new UIApplication(app).ActiveUIDocument.Document.ParameterBindings;

            currentMap.Insert(myDefinition, myBinding, paramGroup);
        }

        public static void RawCreateProjectParameter(Autodesk.Revit.ApplicationServices.Application app, 
                                String name, 
                                ParameterType type, 
                                bool visible, 
                                CategorySet cats, 
                                BuiltInParameterGroup group, 
                                bool inst)
        {
            // The user's shared parameter path is saved so it can be restored once the definition
            // exists. The definition is written into an empty temporary file, so the user's file
            // is not changed.
            String originalFile = app.SharedParametersFilename;
            // GetTempFileName itself creates an empty .tmp file. The name with ".txt" appended is
            // a second file, which is created empty on the next line. Both are deleted below.
            String tempName = System.IO.Path.GetTempFileName();
            String tempFile = tempName + ".txt";
            using(File.Create(tempFile))
            {

            }

            // OpenSharedParameterFile now reads the new empty file, so the group and the
            // definition are created only there.
            app.SharedParametersFilename = tempFile;
            ExternalDefinitonCreationOptions creationOptions = new ExternalDefinitonCreationOptions(name, type);
            ExternalDefinition myDefinition = app.OpenSharedParameterFile().Groups.Create("TemporaryDefintionGroup").Definitions.Create(creationOptions) as ExternalDefinition;

            // The path is restored before the temp files are deleted, so after a normal return the
            // application does not point at a deleted file.
            app.SharedParametersFilename = originalFile;
            System.IO.File.Delete(tempFile);
            System.IO.File.Delete(tempName);
            // A type binding is made first and replaced when inst is true. Execute passes true, so
            // both parameters get an instance binding.
            Binding myBinding = app.Create.NewTypeBinding(cats);
            if (inst) myBinding = app.Create.NewInstanceBinding(cats);

            BindingMap currentMap = new UIApplication(app).ActiveUIDocument.Document.ParameterBindings;

            DefinitionBindingMapIterator bindingIterator =
            currentMap.ForwardIterator();

            // Checks every existing binding by definition name; if any has the requested name,
            // nothing is inserted. Example: on a second run CS_SCHEDULEID is already bound,
            // nameIsFree becomes false and the map stays as it was, although a temporary
            // definition was still created and discarded.
            bool nameIsFree = true;

            while (bindingIterator.MoveNext())
            {
                Definition definition = bindingIterator.Key;

                ElementBinding binding = (ElementBinding)bindingIterator.Current;

                if (definition.Name == name)
                {
                    nameIsFree = false;
                }
            }


            if (((DefinitionBindingMap)currentMap)[myDefinition] != null)
            {
                int ty = 0;
            }

            if (nameIsFree)
            {

                currentMap.Insert(myDefinition, myBinding, group);
            }

        }
    }
}
