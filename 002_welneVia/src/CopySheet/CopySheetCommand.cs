/*
 * Revit command that collects the active application, document and view, passes them to a
 * CopySheetForm, then shows it modally.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using Autodesk.Revit.DB;

namespace CopySheet
{
	/// <summary>
	/// With manual transaction mode Revit opens no transaction, so any model edits must start their
	/// own.
	/// </summary>
	[Transaction(TransactionMode.Manual)]
	[Regeneration(RegenerationOption.Manual)]
	
	internal class CopySheetCommand : IExternalCommand
	{
		public UIApplication uiApp;
	  	public UIDocument uidoc;
	  	public Document document;
	  	public View	view;
	  	
		public Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
		{
			uiApp = commandData.Application;
			uidoc = uiApp.ActiveUIDocument;
	  		document = uidoc.Document;
	  		view = document.ActiveView;
	  		
			using (var fInterface = new CopySheetForm()){
				
				fInterface.uiApp = uiApp;
				fInterface.uidoc = uidoc;
				fInterface.document = document;
				fInterface.view = view;
				
				
				fInterface.initForm();
				fInterface.ShowDialog();
			}
			             
			// The dialog result is ignored, so success is returned even if the form is cancelled.
			return Result.Succeeded;
		}
	}
}
