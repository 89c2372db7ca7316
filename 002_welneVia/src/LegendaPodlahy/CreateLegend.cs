/*
 * Draws a legend of floor and roof types into the active legend view: one cloned sample for each
 * selected type, with a heading and notes for each layer's material and thickness. Execute first
 * checks three things: the active view is a legend, that view holds a detail-group template, and
 * the model has floors or footprint roofs. It then brings the stored per-type records in line with
 * the types in use, fills the form's two grids and shows the form modally. When the form raises
 * createLegend, f_createLegend spreads the selection over one or more views and calls
 * generateLegend once for each view. The selectedfloorIndex field carries the position in the
 * selection from one generateLegend call to the next.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Linq;
using System.Text;
using Autodesk.Revit.DB;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI;
using WelneVia;
using WindowHandle = Optimal.WindowHandle;

namespace LegendaPodlahy
{
	[Transaction(TransactionMode.Manual)]
	[Regeneration(RegenerationOption.Manual)]
	public class CreateLegend : IExternalCommand
	{
		/// <summary>
		/// These fields are set at the start of each Execute and read later by the event handler
		/// and generateLegend while the form is open.
		/// </summary>
		public UIApplication uiApp;
		public UIDocument uiDoc;
		public Document document;
		public View view;
		/// <summary>
		/// Index into the form's selectedFloors where the next generateLegend call starts. It is
		/// reset to 0 for each createLegend event and advanced as floors are drawn, so a full view
		/// hands the rest of the selection to the next view.
		/// </summary>
		int selectedfloorIndex = 0;
		/// <summary>
		/// Static, so the Revit main window handle is looked up once and then reused as the dialog
		/// owner in later runs.
		/// </summary>
		private static WindowHandle _hWndRevit = null;

		public Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
		{
			uiApp = commandData.Application;
			uiDoc = uiApp.ActiveUIDocument;
			document = uiDoc.Document;
			view = document.ActiveView;


			// Only a legend view can hold the samples; any other view gets a message, and the
			// command still returns Succeeded.
			if (view.ViewType != ViewType.Legend) {
				TaskDialog dialog = new TaskDialog(WelneVia.Application.LocalizationManager.GetString("Legenda podlahy DialogHeadLine", WelneVia.Application.currentCulture));
				dialog.TitleAutoPrefix = false;
				dialog.MainInstruction = WelneVia.Application.LocalizationManager.GetString("Legenda podlahy Msg1", WelneVia.Application.currentCulture);
				dialog.CommonButtons = TaskDialogCommonButtons.Ok;
				dialog.DefaultButton = TaskDialogResult.Ok;
				dialog.Show();
			}
			else {
				// A detail group owned by the active view is the template that every sample is
				// cloned from; without one, nothing can be drawn.
				ElementCategoryFilter sheetFilter = new ElementCategoryFilter(BuiltInCategory.OST_IOSDetailGroups);
				FilteredElementCollector sheetCollector = new FilteredElementCollector(document, view.Id);
				sheetCollector.WherePasses(sheetFilter);
				if (sheetCollector.Count() == 0) {
					TaskDialog dialog = new TaskDialog(WelneVia.Application.LocalizationManager.GetString("Legenda podlahy DialogHeadLine", WelneVia.Application.currentCulture));
					dialog.TitleAutoPrefix = false;
					dialog.MainInstruction = WelneVia.Application.LocalizationManager.GetString("Legenda podlahy Msg2", WelneVia.Application.currentCulture);
					dialog.CommonButtons = TaskDialogCommonButtons.Ok;
					dialog.DefaultButton = TaskDialogResult.Ok;
					dialog.Show();
				}
				else {
					// Elements of class CeilingAndFloor or FootPrintRoof anywhere in the document
					// supply the types to list.
					ElementClassFilter floorFilter = new ElementClassFilter(typeof(CeilingAndFloor));
					ElementClassFilter roofFilter = new ElementClassFilter(typeof(FootPrintRoof));
					ElementClassFilter wallFilter = new ElementClassFilter(typeof(Wall));
					List<ElementFilter> filterList = new List<ElementFilter>();
					filterList.Add(floorFilter);
					filterList.Add(roofFilter);
					LogicalOrFilter orFilter = new LogicalOrFilter(filterList);
					FilteredElementCollector floorCollector = new FilteredElementCollector(document);
					floorCollector.WherePasses(orFilter);
					if (floorCollector.Count() == 0) {
						TaskDialog dialog = new TaskDialog(WelneVia.Application.LocalizationManager.GetString("Legenda podlahy DialogHeadLine", WelneVia.Application.currentCulture));
						dialog.TitleAutoPrefix = false;
						dialog.MainInstruction = WelneVia.Application.LocalizationManager.GetString("Legenda podlahy Msg3", WelneVia.Application.currentCulture);
						dialog.CommonButtons = TaskDialogCommonButtons.Ok;
						dialog.DefaultButton = TaskDialogResult.Ok;
						dialog.Show();
					}
					else {
						if (null == _hWndRevit) {
							Process currentProcess = Process.GetCurrentProcess();
							IntPtr Ptr = currentProcess.MainWindowHandle;
							_hWndRevit = new WindowHandle(Ptr);
						}


						using (ListOfFloors frmFloors = new ListOfFloors()) {

							frmFloors.document = document;
							frmFloors.createLegend += new EventHandler(f_createLegend);

							System.Data.DataTable floorsTable = new System.Data.DataTable();
							floorsTable.Columns.Add("floorName");
							floorsTable.Columns.Add("isUse");
							floorsTable.Columns.Add("floorID");
							List<ElementId> generatedLegends = new List<ElementId>();

							// Stored records are loaded; when nothing is stored yet, a fresh empty
							// DataFormat is used.
							RWData iRWData = new RWData(document);
							DataFormat data = iRWData.Read();
							if (data == null) {
								data = new DataFormat();
							}

							List<int> floorTypes = new List<int>();

							// Adds one record for each type id not yet described, so several
							// elements of one type yield a single record; new records start as not
							// generated.
							foreach (Element floor in floorCollector) {
								floorTypes.Add(floor.GetTypeId().IntegerValue);
								if (data.describedFloors.Where(p => p.floorTypeID == floor.GetTypeId().IntegerValue).ToList().Count == 0) {
									LegendaPodlahy pod = new LegendaPodlahy();
									pod.floorTypeID = floor.GetTypeId().IntegerValue;
									pod.generatedElement = null;
									pod.isGenerated = false;

									data.describedFloors.Add(pod);
								}
							}
							// Drops records whose type no longer occurs on any collected element.
							// They are gathered first because the list can't be changed while it
							// is being enumerated.
							List<LegendaPodlahy> removeDescribedFloors = new List<LegendaPodlahy>();
							foreach (LegendaPodlahy describedFloor in data.describedFloors) {
								if (!floorTypes.Contains(describedFloor.floorTypeID)) {
									removeDescribedFloors.Add(describedFloor);
								}
							}

							foreach (LegendaPodlahy removeitem in removeDescribedFloors) {
								data.describedFloors.Remove(removeitem);
							}

							// The synced records are saved before the form opens, so
							// generateLegend later reads the same set.
							iRWData.Save(data);

							foreach (LegendaPodlahy describedFloor in data.describedFloors) {
								// The id is a type id, so this fetches the type element and the
								// grid shows its name. Column 1 is the localized yes/no of
								// isGenerated and column 2 is the id.
								Element floor = document.GetElement(new ElementId(describedFloor.floorTypeID));

								DataRow row = floorsTable.NewRow();
								row[0] = floor.Name;
								row[1] = describedFloor.isGenerated ? WelneVia.Application.LocalizationManager.GetString("Ano", WelneVia.Application.currentCulture) : WelneVia.Application.LocalizationManager.GetString("Ne", WelneVia.Application.currentCulture);
								row[2] = describedFloor.floorTypeID;
								floorsTable.Rows.Add(row);

							}
							frmFloors.dataGridView.DataSource = floorsTable;
							frmFloors.lblFloorCount.Text = floorsTable.Rows.Count.ToString();

							System.Data.DataTable viewLegendTable = new System.Data.DataTable();
							viewLegendTable.Columns.Add("legendName");
							viewLegendTable.Columns.Add("legendID");

							ElementClassFilter viewFillter = new ElementClassFilter(typeof(View));
							FilteredElementCollector viewCollector = new FilteredElementCollector(document);

							// Every legend view in the document is listed with its name and
							// integer id.
							var viewList = (from p in viewCollector.WherePasses(viewFillter).OfType<View>() where p.ViewType == ViewType.Legend select p).ToList();

							foreach (View legendView in viewList) {
								DataRow row = viewLegendTable.NewRow();

								row[0] = legendView.Name;
								row[1] = legendView.Id.IntegerValue;
								viewLegendTable.Rows.Add(row);
							}

							frmFloors.dgViewLegend.DataSource = viewLegendTable;

							// Shown modally with the Revit window as owner; drawing happens in
							// createLegend events raised while the form is open, and the form is
							// disposed when it closes.
							frmFloors.ShowDialog(_hWndRevit);
						}
					}
				}
			}

			return Result.Succeeded;
		}
		/// <summary>
		/// Works out how many legend views the selected rows need and calls generateLegend once per
		/// view, in order, with all calls sharing selectedfloorIndex.
		/// </summary>
		private void f_createLegend(object sender, EventArgs e)
		{
			ListOfFloors frmFloors = sender as ListOfFloors;
			selectedfloorIndex = 0;

			if (frmFloors.cbMoreViews.Checked) {

				View currentView = view;

				// One view holds rows times cols samples, both taken from the form's combo boxes.
				// Example: 7 selected rows with 2 rows and 2 columns gives ceil(7 / 4) = 2 views.
				double rows = Double.Parse(frmFloors.cbRadky.SelectedItem.ToString());
				double cols = Double.Parse(frmFloors.cbSloupce.SelectedItem.ToString());
				double viewCount = Math.Ceiling(frmFloors.dataGridView.SelectedRows.Count / (rows * cols));
				if (viewCount > 1) {
					// The extra views are copied from an untouched copy of the original, made before
					// the first pass deletes the original's template group and draws its samples.
					// That copy is deleted when all views are done.
					Transaction dupOriginal = new Transaction(document, "generate legend");
					dupOriginal.Start();
					currentView = document.GetElement(view.Duplicate(ViewDuplicateOption.WithDetailing)) as View;
					dupOriginal.Commit();
					for (int i = 0; i < viewCount; i++) {
						if (i != 0) {

							// Each extra view is a copy of the untouched copy with detailing, so it
							// gets its own template group. Its name is the original name plus i+1,
							// e.g. "Legend2".
							Transaction dupWithDetailing = new Transaction(document, "generate legend");
							dupWithDetailing.Start();

							ElementId currentViewDuplID = currentView.Duplicate(ViewDuplicateOption.WithDetailing);

							View iView = document.GetElement(currentViewDuplID) as View;
							iView.Name = view.Name + (i + 1);
							dupWithDetailing.Commit();

							generateLegend(iView, frmFloors);
						}
						else {
							// The first pass draws into the active original view itself.
							generateLegend(view, frmFloors);
						}
					}
					// The untouched copy only serves as a source for duplicates, so it is removed
					// after the last view is drawn.
					Transaction deleteOriginal = new Transaction(document, "generate legend");
					deleteOriginal.Start();
					document.Delete(currentView.Id);
					deleteOriginal.Commit();

				}
				else {
					// This path covers a selection that fits one view, or an unchecked multi-view
					// box. Everything goes into the active view, and floors beyond rows times cols
					// are left out.
					generateLegend(view, frmFloors);
				}
			}
			else {
				generateLegend(view, frmFloors);
			}

		}

		/// <summary>
		/// Draws as many of the selected types as fit into view v, starting at selectedfloorIndex,
		/// all inside one transaction. It then deletes v's template group and saves the records
		/// with their isGenerated flags and new sample ids.
		/// </summary>
		private void generateLegend(View v, ListOfFloors f)
		{
			uiDoc.ActiveView = v;

			// An exception leaves the method through the using, which rolls the transaction back.
			using Transaction resourcesTransaction = new Transaction(document, "generate legend");
			resourcesTransaction.Start();



			RWData iRWData = new RWData(document);
			DataFormat data = iRWData.Read();
			double resBBoxMax = 0;
			int columnNum = 0;
			int rowNum = 0;

			// Turns the view scale into a spacing divisor. At 1:50, scale is 1 / 50 * 100 = 2, so
			// the 34 and 20 offsets below become 17 and 10; at 1:100 they stay 34 and 20.
			double scale = 1 / (double) v.Scale * 100;

			int maxColumnCount = int.Parse(f.cbSloupce.SelectedItem.ToString());
			int maxRowCount = int.Parse(f.cbRadky.SelectedItem.ToString());


			//vyhleda zdrojovou legendu
			Element resourceDetailGroup = null;
			// Only the first detail group owned by v is used as the template.
			ElementCategoryFilter resourceFilter = new ElementCategoryFilter(BuiltInCategory.OST_IOSDetailGroups);
			FilteredElementCollector resourceCollector = new FilteredElementCollector(document, v.Id);
			resourceCollector.WherePasses(resourceFilter);
			if (resourceCollector.Count() > 0) {
				resourceDetailGroup = resourceCollector.First();
			}

			//Zarovna legendu do leveho dolniho rohu viewportu
			if (resourceDetailGroup != null) {
				BoundingBoxXYZ bbox = resourceDetailGroup.get_BoundingBox(v);
				// Move is relative, so shifting by minus the minimum corner puts the group's lower
				// left at the origin. The box is read again because the move changes it, and its
				// new top Y becomes the alignment height for the first row.
				resourceDetailGroup.Location.Move(new XYZ(-bbox.Min.X, -bbox.Min.Y, -bbox.Min.Z));
				bbox = resourceDetailGroup.get_BoundingBox(v);
				resBBoxMax = bbox.Max.Y;
			}

			//vyhleda stavebni dily
			ElementClassFilter wallFilter1 = new ElementClassFilter(typeof(Wall), false);
			ElementClassFilter wallFilter2 = new ElementClassFilter(typeof(Wall), true);
			// A class filter ORed with its own inverse passes every element, so the collector
			// yields everything owned by v except the template group.
			LogicalOrFilter orFilter = new LogicalOrFilter(wallFilter1, wallFilter2);

			FilteredElementCollector partCollector = new FilteredElementCollector(document, v.Id);



			List<ElementId> exceptionsID = new List<ElementId>();
			exceptionsID.Add(resourceDetailGroup.Id);


			partCollector.Excluding(exceptionsID).WherePasses(orFilter);



			//promaze vsechny produkty. musi jit o fuj-postup, protoze nase aplikace vlastne ani nebyla navrzena pro opakovane generovani
			//tedy jednou vygenerovat, pozabij a vygeneruj znovu. Uzivatel by takovou moznost mel mit, mel by moci konkretni floor vymenit, pokud treba je targeten na
			//jiny material
			foreach (var item in partCollector) {
				if (item.Category == null) {
					continue;
				}
				document.Delete(item.Id);

			}



			// selectedfloorIndex is updated before any check. When the view fills and the loop
			// breaks, it therefore points at the first floor not drawn, and the next call resumes
			// there.
			for (int floorIndex = selectedfloorIndex; floorIndex < f.selectedFloors.Count; floorIndex++) {
				selectedfloorIndex = floorIndex;

				bool columnCounterSwitch = false;
				// Starts a new row after maxColumnCount samples and stops at maxRowCount rows.
				// Example with 2 columns and 3 rows: floors 0-1 go to row 0, 2-3 to row 1 and 4-5
				// to row 2; floor 6 would start row 3, so the loop breaks.
				if (columnNum == maxColumnCount) {
					columnNum = 0;
					rowNum++;
					columnCounterSwitch = true;

					if (rowNum == maxRowCount) {
						break;
					}
				}

				int id = f.selectedFloors[floorIndex];

				// The first record matching the selected id is marked as generated.
				data.describedFloors.Where(p => p.floorTypeID == id).ToList()[0].isGenerated = true;
				Element floor = document.GetElement(new ElementId(id));

				// The selected id is a type id, so this element is the type itself; its name,
				// parameters and compound structure are used below.
				HostObjAttributes floorType = floor as HostObjAttributes;

				// Clones the template. A new group wraps it, and a second instance of that group
				// type is placed at the same point, so ungrouping that instance yields fresh
				// copies of its members.
				Group hostGroup = document.Create.NewGroup(new List<ElementId> { resourceDetailGroup.Id });
				LocationPoint hostGrouploc = hostGroup.Location as LocationPoint;

				Group placedHostGroup = document.Create.PlaceGroup(hostGrouploc.Point, hostGroup.GroupType);


				Element floorCopyElement = null;

				ICollection<ElementId> ungroubMembers = placedHostGroup.UngroupMembers();

				if (ungroubMembers.Count > 0) {
					// The first ungrouped member becomes this type's sample element.
					floorCopyElement = document.GetElement(ungroubMembers.First());
				}




				// Ungrouping the wrapper leaves the template group standing alone again, so the
				// next floor can clone it and it can be deleted at the end. The placed instance's
				// group type is then removed.
				hostGroup.UngroupMembers();

				document.Delete(placedHostGroup.GetTypeId());

				// The sample's ELEM_PARTITION_PARAM is set to the selected type id.
				Parameter param = floorCopyElement.get_Parameter(BuiltInParameter.ELEM_PARTITION_PARAM);
				//parameter muzem zmenit na obycejnou podlahu
				param.Set(floor.Id);





				if (floorCopyElement != null) {
					//register updater
					List<ElementId> deletElements = new List<ElementId>();
					deletElements.Add(floorCopyElement.Id);

					// The updater is registered once per session as optional and given a deletion
					// trigger on this sample. If the sample is deleted later, ElementUpdater can
					// then reset this record.
					ElementUpdater elementUpdater =
						new ElementUpdater(document.Application.ActiveAddInId);
					if (!UpdaterRegistry.IsUpdaterRegistered(elementUpdater.GetUpdaterId()))
						UpdaterRegistry.RegisterUpdater(elementUpdater, true);

					UpdaterRegistry.AddTrigger(elementUpdater.GetUpdaterId(), document, deletElements, Element.GetChangeTypeElementDeletion());



					BoundingBoxXYZ bbox = floorCopyElement.get_BoundingBox(v);








					// Stores the sample id so the record can be matched when that element is
					// deleted.
					data.describedFloors.Where(p => p.floorTypeID == id).ToList()[0].generatedElement = floorCopyElement.Id.IntegerValue;



					// Move is relative: the sample shifts by its own minimum corner, plus 34 /
					// scale per column and minus 20 / scale per row. Example at scale 2, column 1,
					// row 1: Min.X + 17 in X and Min.Y - 10 in Y.
					floorCopyElement.Location.Move(new XYZ((bbox.Min.X + ((34 / scale) * columnNum)), bbox.Min.Y - ((20 / scale) * rowNum), bbox.Min.Z));


					bbox = floorCopyElement.get_BoundingBox(v);

					// The first sample of a new row sets that row's top height. Every other sample
					// is moved vertically so its top matches, which lines up samples of different
					// thickness along one top edge.
					if (columnCounterSwitch) {
						resBBoxMax = bbox.Max.Y;
						columnCounterSwitch = false;
					}
					if (bbox.Max.Y != resBBoxMax) {
						floorCopyElement.Location.Move(new XYZ(0, resBBoxMax - bbox.Max.Y, 0));
						bbox = floorCopyElement.get_BoundingBox(v);
					}

					ElementClassFilter textNoteTypeFilter = new ElementClassFilter(typeof(TextNoteType));
					FilteredElementCollector textNoteTypeCollector = new FilteredElementCollector(document);
					// Reuses a text type named CS_Arial_2mm when exactly one exists; otherwise the
					// first text type in the document is duplicated under that name.
					var textNoteTypeListColl = from p in textNoteTypeCollector.WherePasses(textNoteTypeFilter).OfType<TextNoteType>().ToList() where p.Name == "CS_Arial_2mm" select p;
					var textNoteTypeList = textNoteTypeListColl.ToList();
					TextNoteType textNoteTypeToApply = null;
					if (textNoteTypeList.Count == 1) {
						textNoteTypeToApply = textNoteTypeList[0];
					}
					else {
						TextNoteType farstPossibleTextNoteType = textNoteTypeCollector.WherePasses(textNoteTypeFilter).OfType<TextNoteType>().First();

						if (farstPossibleTextNoteType != null) {
							textNoteTypeToApply = farstPossibleTextNoteType.Duplicate("CS_Arial_2mm") as TextNoteType;
							// Revit stores lengths in feet, so 2 mm is 2 / 304.8 ft. Tab size,
							// spell check and background are all set to 0.
							textNoteTypeToApply.get_Parameter(BuiltInParameter.TEXT_SIZE).Set(2.0 * 1 / 304.8);
							textNoteTypeToApply.get_Parameter(BuiltInParameter.TEXT_TAB_SIZE).Set(0);
							textNoteTypeToApply.get_Parameter(BuiltInParameter.SPELLING_CHECK_ON).Set(0);
							textNoteTypeToApply.get_Parameter(BuiltInParameter.TEXT_BACKGROUND).Set(0);
						}
					}
					//TEXT NOTE KOTA HLAVNI
					XYZ tnPoint = new XYZ(bbox.Min.X, (bbox.Max.Y + 2 / scale), bbox.Max.Z);
					String tnText = "";
					//vyhledani atributu pro mark
					List<Parameter> typeMarkList = (from p in floorType.Parameters.OfType<Parameter>() where p.Id.IntegerValue == -1001405 select p).ToList();
					if (typeMarkList.Count > 0) {
						tnText = typeMarkList[0].AsString();
					}
					if (tnText != null && tnText.Length > 0) {

						tnText += " " + floorType.Name;
					}
					else {
						tnText += floorType.Name;
					}
					TextNote tn = document.Create.NewTextNote(v, tnPoint, v.RightDirection, v.UpDirection, 10, TextAlignFlags.TEF_ALIGN_LEFT, tnText);
					tn.TextNoteType = textNoteTypeToApply;
					tn.Width = 30 / scale;

					//text note popisu vrstev///
					List<XYZ> tnPoints = new List<XYZ>();
					// Layer notes start 1 / scale right of the sample's top-right corner and 0.28
					// / scale above it, then run downward with one note per layer.
					XYZ nextPoint = bbox.Max.Add(v.RightDirection.Multiply(1.0 / scale)).Add(v.UpDirection.Multiply(0.28 / scale));
					if (floorType.GetCompoundStructure() != null) {


						foreach (CompoundStructureLayer clayer in floorType.GetCompoundStructure().GetLayers()) {

							Material material = document.GetElement(clayer.MaterialId) as Material;
							// A layer with no material shows this localized fallback text.
							String materialName = WelneVia.Application.LocalizationManager.GetString("Popis skladby Msg4", WelneVia.Application.currentCulture);
							if (material != null) {
								materialName = material.Name;
							}

							TextNote tnLayerDescription = document.Create.NewTextNote(v, nextPoint, v.RightDirection, v.UpDirection, 10, TextAlignFlags.TEF_ALIGN_LEFT, materialName);
							tnLayerDescription.TextNoteType = textNoteTypeToApply;
							tnLayerDescription.Width = 15 / scale;
							tnPoints.Add(nextPoint);
							// A note taller than 0.020 moves the next point down by 2 / scale
							// instead of 1 / scale.
							if (tnLayerDescription.Height > 0.020) {
								nextPoint = nextPoint.Subtract(v.UpDirection.Multiply(2.0 / scale));

							}
							else {
								nextPoint = nextPoint.Subtract(v.UpDirection.Multiply(1.0 / scale));
							}
						}
						//text note popisu vrstev///      



						Int32 tnPointIndex = 0;
						//text note tlousteky//
						foreach (CompoundStructureLayer clayer in floorType.GetCompoundStructure().GetLayers()) {

							// Thickness notes follow the same layer order, so
							// tnPoints[tnPointIndex] is this layer's material-note point. Each
							// note is placed 15 / scale further right, with a width of its text
							// length divided by scale.
							String widthToSet = Utils.getUnit(clayer.Width);
							TextNote tnLayerDescription = document.Create.NewTextNote(v, tnPoints[tnPointIndex].Add(v.RightDirection.Multiply(15 / scale)), v.RightDirection, v.UpDirection, 10, TextAlignFlags.TEF_ALIGN_LEFT, widthToSet);
							tnLayerDescription.Width = widthToSet.Length / scale;
							tnLayerDescription.TextNoteType = textNoteTypeToApply;
							tnPointIndex += 1;
						}


						//text note tlousteky//
					}
					else {

						//get the name
						Parameter dsc = floorType.get_Parameter(BuiltInParameter.ALL_MODEL_TYPE_NAME);
						// Without a compound structure, one note with the ALL_MODEL_TYPE_NAME
						// value goes at the first layer-note point, provided that parameter and
						// its string exist.
						if (dsc != null) {
							// The type name is held as text.
							String typeName = dsc.AsString();

							if (typeName != null) {

								TextNote tnLayerDescription = document.Create.NewTextNote(v, nextPoint, v.RightDirection, v.UpDirection, 10, TextAlignFlags.TEF_ALIGN_LEFT, typeName);
								tnLayerDescription.TextNoteType = textNoteTypeToApply;
								tnLayerDescription.Width = 15 / scale;
							}
						}
					}
				}
				//column counter
				columnNum += 1;
			}

			// The template only served as a source for clones, so it is removed from v once all
			// samples are drawn.
			document.Delete(resourceDetailGroup.Id);




			// Saves the records with the isGenerated flags and sample ids set above, before the
			// commit.
			iRWData.Save(data);

			resourcesTransaction.Commit();
		}



	}
}
