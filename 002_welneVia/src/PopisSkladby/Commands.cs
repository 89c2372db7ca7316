/*
 * Runs the structure-description command. In demo mode it first shows a notice, and it refuses 3D
 * views with a message. It then opens the "spine" transaction and lets the user pick one floor,
 * roof, wall or ceiling element. The pick point, the element, the document, the active view, an
 * empty group list and null are passed to the GenerateSpine constructor, which does the work while
 * the transaction is open. Cancelling the pick ends the command as a success with nothing
 * generated.
 */
using System;
using System.IO;
using System.Reflection;
using System.Collections.Generic;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.IFC;
using Autodesk.Revit.UI;
using Autodesk.Revit.UI.Events;
using Autodesk.Revit.UI.Selection;

using WelneVia;

namespace PopisSkladby
{
	[Transaction(TransactionMode.Manual)]
	[Regeneration(RegenerationOption.Manual)]
	public class Commands : IExternalCommand
	{
		public Result Execute(
			ExternalCommandData commandData,
			ref string message,
			ElementSet elements)
		{
			// The demo notice is only informational; the command continues after it is closed.
			if (Application.isDemo)
			{
				TaskDialog taskD
					= new TaskDialog(Application.LocalizationManager.GetString("Popis skladby DialogHeadLine", Application.currentCulture));
				taskD.TitleAutoPrefix = false;
				taskD.MainInstruction = Application.LocalizationManager.GetString("Popis skladby Msg1", Application.currentCulture);
				taskD.CommonButtons = TaskDialogCommonButtons.Ok;
				taskD.DefaultButton = TaskDialogResult.Ok;
				taskD.Show();
			}

			UIApplication uiapp = commandData.Application;

			UIDocument uidoc = uiapp.ActiveUIDocument;
			Document document = uidoc.Document;

			View view = document.ActiveView;
			// In 3D views the command shows a message and stops, still returning Succeeded.
			if (view.ViewType == ViewType.ThreeD)
			{
				TaskDialog taskD = new TaskDialog(Application.LocalizationManager.GetString("Popis skladby DialogHeadLine", Application.currentCulture));
				taskD.TitleAutoPrefix = false;
				taskD.MainInstruction = Application.LocalizationManager.GetString("Popis skladby Msg2", Application.currentCulture);
				taskD.CommonButtons = TaskDialogCommonButtons.Ok;
				taskD.DefaultButton = TaskDialogResult.Ok;
				
				taskD.Show();
				return Result.Succeeded;
			}

			// The transaction is opened before picking so GenerateSpine can change the document;
			// it is committed on every path, and an exception rolls it back.
			using Transaction tran = new Transaction(document, "spine");
			tran.Start();

			Reference pickedObj = null;
			Element elementInstance = null;
			XYZ pt = null;
			try
			{
				// PickObject throws when the user cancels the pick, so any exception here ends the
				// command through the catch.
				pickedObj = uidoc.Selection.PickObject(ObjectType.Element, new SelectionFilterPopisSkladby(), Application.LocalizationManager.GetString("Popis skladby promt", Application.currentCulture));
				elementInstance = document.GetElement(pickedObj);
				pt = pickedObj.GlobalPoint;
			}
			catch (Exception)
			{	
				tran.Commit();
				return Result.Succeeded;
			}
			// The constructor call itself performs the generation; the created object is not kept.
			new GenerateSpine(pt, elementInstance, document, view, new List<Group>(), null);

			tran.Commit();
			return Result.Succeeded;
		}
	}
}
