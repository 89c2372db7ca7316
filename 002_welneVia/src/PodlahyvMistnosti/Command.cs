/*
 * Fills each room's "Typ Podlahy" text parameter with the distinct type names of the floors that
 * bound it. Execute asks FindRoomBoundingFloors for a room-to-floor-ids map, which comes from the
 * room geometry computed by SpatialElementGeometryCalculator. getRoomParameter supplies the target
 * parameter and binds the shared definition first if the room lacks it. FindJoinedFloor is a
 * separate path: it creates a detail section around one floor and has getTouchingFloor walk,
 * recursively, the floors whose bounding boxes meet along the view's up direction. The
 * touchingElements list is shared across that recursion.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Architecture;
using Autodesk.Revit.DB.Mechanical;
using Autodesk.Revit.DB.Structure;
using Autodesk.Revit.UI;
using Autodesk.Revit.UI.Selection;

using WelneVia;

using Application = WelneVia.Application;

namespace PodlahyvMistnosti
{
	[Regeneration(RegenerationOption.Manual)]
	[Transaction(TransactionMode.Manual)]
	internal class Command : IExternalCommand
	{
		/// <summary>
		/// These size the section box that FindJoinedFloor builds in the floor's local coordinates,
		/// in Revit internal units: 10 on each side of the origin across, and 5 below it down to 0.
		/// </summary>
		private const double LENGTH = 10;
		private const double HEIGHT = 5;

		/// <summary>
		/// These fields are filled by Execute; later methods read document from here rather than
		/// taking it as an argument.
		/// </summary>
		public UIApplication uiApp;
		public UIDocument uidoc;
		public Document document;
		public View view;
		/// <summary>
		/// Holds the integer ids that getTouchingFloor has already visited, so the recursion never
		/// returns to an element. FindJoinedFloor resets it before each search.
		/// </summary>
		public List<int> touchingElements;
		
		public Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
		{
			uiApp = commandData.Application;
			uidoc = uiApp.ActiveUIDocument;
			document = uidoc.Document;
			view = document.ActiveView;

			// Null means no rooms were found, and the localized message has already been set for
			// Revit to show.
			var roomfloors = FindRoomBoundingFloors(ref message);
			if (roomfloors == null)
			{
				return Result.Failed;
			}
			else if (roomfloors.Count == 0)
			{
				return Result.Failed;
			}
			{
				foreach (KeyValuePair<Element, List<ElementId>> kp in roomfloors)
				{
					// This first transaction is needed because getRoomParameter may create and
					// bind a shared parameter, which changes the document.
					Transaction tr = new Transaction(uidoc.Document, "typ podlahy");
					tr.Start();

					Parameter roomParameter = getRoomParameter(kp.Key as Room);
					tr.Commit();
					// The value is built from distinct, non-empty type names in first-seen order.
					// For example, floors of types A, B, A give "A, B, ", which the trim below
					// turns into "A, B".
					string parmValue = "";
					List<string> layers = new List<string>();
					foreach(ElementId id in kp.Value)
					{
						Element floor = document.GetElement(id);
						Element	type = document.GetElement(floor.GetTypeId());
						Parameter p = type.get_Parameter(BuiltInParameter.ALL_MODEL_TYPE_NAME);
						string typeName = p.AsString();
						if(typeName!= "")
						{
							if(!layers.Contains(typeName))
							{
								layers.Add(typeName);
							}
						}
					}
					foreach(string layer in layers)
					{
						if(layer == null || layer == "")
						{
							continue;
						}
						parmValue += layer + ", ";
					}
					// This drops the trailing ", ". If a room has no bounding floors, the value
					// stays "" and the parameter is set to an empty string.
					if (parmValue.Length >= 2)
					{
						parmValue = parmValue.Substring(0, parmValue.Length - 2);
					}
					// The value is written in a second transaction of its own, once all floor
					// types have been read.
					tr = new Transaction(uidoc.Document, "typ podlahy");
					tr.Start();
					roomParameter.Set(parmValue);
					tr.Commit();
				}
			}
			return Result.Succeeded;
		}
		/// <summary>
		/// Returns the room's "Typ Podlahy" parameter. When it is missing, the shared definition is
		/// found or created in group "RaldeRio" of the shared parameter file and bound to the Rooms
		/// category, then looked up again. Must run inside an open transaction.
		/// </summary>
		public Parameter getRoomParameter(Room room)
		{
			Parameter result = room.get_Parameter("Typ Podlahy");
			if(result == null)
			{
				string filename = WelneVia.Application.ButtonIconsFolder + "\\WelneViaSharedParameters.txt";
				
				// This changes the application-wide shared parameter file path for the whole
				// session, not just for this document.
				document.Application.SharedParametersFilename = filename;
				DefinitionFile defFile = document.Application.OpenSharedParameterFile();
				DefinitionGroups myGroups = defFile.Groups;
				List<DefinitionGroup> groups = myGroups.OfType<DefinitionGroup>().Where(p2 =>p2.Name == "RaldeRio").ToList();
				DefinitionGroup myGroup = null;
				if (groups.Count == 0)
				{
					myGroup = myGroups.Create("RaldeRio");
				}
				else
				{
					myGroup = groups.First();
				}
				List<Definition> defs = myGroup.Definitions.OfType<Definition>().Where(p2 => p2.Name == "Typ Podlahy").ToList();
				Definition pDefinition = null;
				if (defs.Count == 0)
				{
					pDefinition = myGroup.Definitions.Create("Typ Podlahy", ParameterType.Text);
				}
				else
				{
					pDefinition = defs.First();
				}
				CategorySet categorySet = document.Application.Create.NewCategorySet();
				Category category = document.Settings.Categories.get_Item(BuiltInCategory.OST_Rooms);
				categorySet.Insert(category);
				InstanceBinding instanceBinding =
					document.Application.Create.NewInstanceBinding(categorySet);
				BindingMap map = document.ParameterBindings;
				// The definition is bound as an instance parameter on every room and shown under
				// the plumbing group in the properties.
				map.Insert(pDefinition, instanceBinding,
						  BuiltInParameterGroup.PG_PLUMBING);

				// The lookup is repeated because the room only carries the parameter once the
				// binding exists.
				result = room.get_Parameter("Typ Podlahy");
			}
			return result;
		}
		/// <summary>
		/// return room and its floor dictionary
		/// </summary>
		private Dictionary<Element, List<ElementId>> FindRoomBoundingFloors(ref string message)
		{
			// Spaces are filtered out by GetRoomsElements, so only Room elements take part.
			List<Element> roomElements = GetRoomsElements();

			//if nothing found
			if (roomElements.Count == 0)
			{
				message = Application.LocalizationManager.GetString("Podlahy v mistnost Msg1", Application.currentCulture);
				return null;
			}

			//get spatial geometry calculator to find surrounding elements by room bounds
			ElementFilter floorFilter = new ElementCategoryFilter(BuiltInCategory.OST_Floors);
			var spatialElementGeometryCalculator = new SpatialElementGeometryCalculator(document);
			var roomBoundElementsDict = new Dictionary<Element, List<ElementId>>();

			List<ElementId> boundingFloorIds;
			foreach (SpatialElement spatialElem in roomElements)
			{

				boundingFloorIds = new List<ElementId>();
				// Each room gets an entry before its geometry is computed, so a room whose
				// calculation fails still appears with an empty list.
				roomBoundElementsDict.Add(spatialElem, boundingFloorIds);

				SpatialElementGeometryResults ser = null;
				// A failed geometry calculation is swallowed, and that room is skipped.
				try
				{
					ser = spatialElementGeometryCalculator.CalculateSpatialElementGeometry(spatialElem);
				}
				catch { }
				if(ser==null)
				{
					continue;
				}
				Solid shellSolid = ser.GetGeometry();

				foreach (Face face in shellSolid.Faces)
				{
					IList<SpatialElementBoundarySubface> subfaces = ser.GetBoundaryFaceInfo(face);

					// For each boundary subface, this keeps the host-document id of the bounding
					// element only when it is valid and the element is in the Floors category.
					var floorIdsForFace = from SpatialElementBoundarySubface subface
											  in subfaces
											  let boundingLinkElementId = subface.SpatialBoundaryElement
											  let elementId
											  = boundingLinkElementId.HostElementId
											  where elementId != ElementId.InvalidElementId
											  && floorFilter.PassesFilter(document, elementId)
											  let host = document.GetElement(elementId) as Floor
											  select elementId;

					foreach (var curId in floorIdsForFace)
					{
						// One floor can bound several faces, so an id may be added more than once.
						// Execute later collapses the duplicates by type name.
						if (roomBoundElementsDict.ContainsKey(spatialElem))
						{
							boundingFloorIds = roomBoundElementsDict[spatialElem];
							boundingFloorIds.Add(curId);
						}
					}
				}
			}
			return roomBoundElementsDict;
			

		}
		/// <summary>
		/// This method works inside one transaction that it commits itself. The committed changes
		/// include the floor's structural flags and the new detail section.
		/// </summary>
		public List<Floor> FindJoinedFloor(Floor fl)
		{
			Transaction tran = new Transaction(document);

			tran.Start("Temporarily set work plane to pick point in 3D");
			Parameter structuralParameter = fl.get_Parameter(BuiltInParameter.FLOOR_PARAM_IS_STRUCTURAL);
			if (structuralParameter != null)
				structuralParameter.Set(1);
			structuralParameter = fl.get_Parameter((BuiltInParameter)(-1001552));
			if (structuralParameter != null)
				structuralParameter.Set(1);
			// The document is regenerated so the structural change applies before
			// GenerateFloorTransform reads the floor's analytical model.
			document.Regenerate();
			// The box spans (-10,-10,-5) to (10,10,0) in the transform's coordinates, which places
			// it around the floor's middle point.
			BoundingBoxXYZ bb = new BoundingBoxXYZ();
			bb.Enabled = true;

			XYZ maxPoint = new XYZ(LENGTH, LENGTH, 0);
			XYZ minPoint = new XYZ(-LENGTH, -LENGTH, -HEIGHT);
			bb.Max = maxPoint;
			bb.Min = minPoint;
			var trans = GenerateFloorTransform(fl);
			bb.Transform = trans;
			// This takes the first view family type whose family is Section.
			var vft = new FilteredElementCollector(document).OfClass(typeof(ViewFamilyType)).Cast<ViewFamilyType>().FirstOrDefault(x => ViewFamily.Section == x.ViewFamily);
			ViewSection vs = ViewSection.CreateDetail(document, vft.Id, bb);

			touchingElements = new List<int>();
			// The search starts with no origin, so getTouchingFloor derives one from the floor's
			// bounding box in the new section.
			List<Floor> touchingFloors = getTouchingFloor(document, vs, fl, null);

			tran.Commit();
			return touchingFloors;
		}
		private List<Element> GetRoomsElements()
		{
			var result = new List<Element>();

			var roomFilter = new RoomFilter() as ElementFilter;
			var spaceFilter = new SpaceFilter() as ElementFilter;
			var combinedFilter = new LogicalOrFilter(roomFilter, spaceFilter);
			var roomSpaceCollector = new FilteredElementCollector(document);

			// The rooms-or-spaces collector is narrowed to Room instances, so spaces never reach
			// the result.
			result.AddRange((roomSpaceCollector.WherePasses(combinedFilter).ToElements())
				.Where(p => p is Room));

			return result;
		}
		/// <summary>
		/// Returns null when the floor has no analytical model or no raw analytical curves.
		/// Otherwise it returns a transform centred on the curves' middle point, whose X, Y and Z
		/// axes are the right, up and view directions that XYZMath derives.
		/// </summary>
		private Transform GenerateFloorTransform(Floor floor)
		{
			Transform transform = null;
			AnalyticalModel analyticalModel = floor.GetAnalyticalModel();
			if (null == analyticalModel)
			{
				return transform;
			}

			CurveArray curveArray = document.Application.Create.NewCurveArray();

			IList<Curve> curves = analyticalModel.GetCurves(AnalyticalCurveType.RawCurves);
			foreach (Curve curve in curves)
			{
				curveArray.Append(curve);
			}

			if (null == curveArray || curveArray.IsEmpty)
			{
				return transform;
			}

			transform = Transform.Identity;

			XYZ origin = XYZMath.FindMiddlePoint(curveArray);
			transform.Origin = origin;

			XYZ direction = XYZMath.FindFloorViewDirection(curveArray);
			XYZ rightDirection = XYZMath.FindRightDirection(direction);
			XYZ upDirection = XYZMath.FindUpDirection(direction);

			transform.set_Basis(0, rightDirection);
			transform.set_Basis(1, upDirection);
			transform.set_Basis(2, direction);

			return transform;
		}

		/// <summary>
		/// The element's bounding box in the view gives an origin, which by default is its Max
		/// point moved 0.1 against the view's right direction. The outline then spans 5 up and 5
		/// down from that origin along the view's up direction. The same origin is passed down
		/// every level of the recursion.
		/// </summary>
		public List<Floor> getTouchingFloor(Document document, View view, Element pElem, XYZ origin)
		{
			List<Floor> touchingFloors = new List<Floor>();
			BoundingBoxXYZ pElemBB = pElem.get_BoundingBox(view);
			if (origin == null)
				origin = pElemBB.Max.Subtract(view.RightDirection.Multiply(0.1));
			XYZ outMin = origin.Subtract(view.UpDirection.Multiply(5.0));
			XYZ outMax = origin.Add(view.UpDirection.Multiply(5.0));

			Outline myOutLn = new Outline(outMin, outMax);

			FilteredElementCollector col = new FilteredElementCollector(document);

			// The collector is filtered for the floor and for every floor or ceiling the search
			// reaches from it.
			if (pElem is CeilingAndFloor)
			{
				BoundingBoxIntersectsFilter bbif = new BoundingBoxIntersectsFilter(myOutLn);
				ElementClassFilter floorFilter = new ElementClassFilter(typeof(Floor));
				ElementClassFilter ceilFilter = new ElementClassFilter(typeof(CeilingAndFloor));
				LogicalOrFilter floorOrCeilingFilter = new LogicalOrFilter(floorFilter, ceilFilter);
				LogicalAndFilter touchingFilter = new LogicalAndFilter(bbif, floorOrCeilingFilter);
				ICollection<ElementId> excludedIds = new List<ElementId>();
				excludedIds.Add(pElem.Id);
				col.Excluding(excludedIds).WherePasses(touchingFilter);
			}

			{
				double minPos = 0;
				double maxPos = 0;

				BoundingBoxXYZ bb = pElem.get_BoundingBox(view);
				// Adding UpDirection to a point changes only the coordinates along which up has a
				// component, so minPos and maxPos pick the box extent on that axis. For up (0,0,1)
				// and a box with Z from -0.5 to 0, minPos is -0.5 and maxPos is 0. When several
				// axes change, the last one checked wins.
				XYZ pp = bb.Min.Add(view.UpDirection);

				if (pp.X != bb.Min.X)
					minPos = bb.Min.X;
				if (pp.Y != bb.Min.Y)
					minPos = bb.Min.Y;
				if (pp.Z != bb.Min.Z)
					minPos = bb.Min.Z;

				pp = bb.Max.Add(view.UpDirection);
				if (pp.X != bb.Max.X)
					maxPos = bb.Max.X;
				if (pp.Y != bb.Max.Y)
					maxPos = bb.Max.Y;
				if (pp.Z != bb.Max.Z)
					maxPos = bb.Max.Z;
				
				

				foreach (Element elem in col)
				{
					if (touchingElements.Contains(elem.Id.IntegerValue))
						continue;

					BoundingBoxXYZ otherBox = elem.get_BoundingBox(view);
					if (otherBox == null) continue;

					double max = 0, min = 0;

					pp = otherBox.Max.Add(view.UpDirection);
					if (pp.X != otherBox.Max.X)
						max = otherBox.Max.X;
					if (pp.Y != otherBox.Max.Y)
						max = otherBox.Max.Y;
					if (pp.Z != otherBox.Max.Z)
						max = otherBox.Max.Z;

					pp = otherBox.Min.Add(view.UpDirection);
					if (pp.X != otherBox.Min.X)
					{
						min = otherBox.Min.X;
					}
					if (pp.Y != otherBox.Min.Y)
					{
						min = otherBox.Min.Y;
					}
					if (pp.Z != otherBox.Min.Z)
					{
						min = otherBox.Min.Z;
					}

					// An element touches when its top meets this element's bottom or its bottom
					// meets this element's top, compared with Utils.IsEqual. With the numbers
					// above, a floor whose max Z is -0.5 matches.
					if (Utils.IsEqual(max, minPos) || Utils.IsEqual(min, maxPos))
					{
						if (elem is Floor)
						{
							touchingFloors.Add(elem as Floor);
						}

						// The id is recorded before recursing, so the element cannot be visited
						// again. Floors found further along the chain are added to this same
						// result.
						touchingElements.Add(elem.Id.IntegerValue);
						touchingFloors.AddRange(getTouchingFloor(document, view, elem, origin));
					}
				}
			}

			return touchingFloors;
		}
		 
		/// <summary>
		/// Supplies the current process's main window handle as a WinForms owner window.
		/// </summary>
		private class RevitWindow : System.Windows.Forms.IWin32Window
		{
			public IntPtr Handle
			{
				get
				{
					return System.Diagnostics.Process.GetCurrentProcess().MainWindowHandle;
				}
			}
		}
	}
}
