/*
 * Starts a Revit add-in. It reads language, unit and license settings from the current user's
 * registry, starts three bundled plugins, and checks a license through a native library whose file
 * checksum must match first. Without a valid license it adds a single 3D panel. With one, it
 * subscribes to document events and builds the full ribbon. For project documents the handlers
 * register dynamic model updaters and keep a per-project time log in the static timerLog, which is
 * filled when a tracked document opens, updated on each change, written into the document on save,
 * re-keyed on Save As and dropped on close.
 */
using System;
using System.IO;
using System.Globalization;
using System.Resources;
using System.Linq;
using System.Collections.Generic;
using System.Reflection;

using RaldeRio;

using Autodesk.Revit.UI;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Events;
using System.Runtime.InteropServices;
using Microsoft.Win32;

namespace WelneVia
{
	/// <summary>
	/// Revit makes one instance and calls OnStartup when it loads the add-in. State that other code
	/// must reach, such as settings, the time log and the door updater, is kept in public static
	/// fields rather than on the instance.
	/// </summary>
	[Regeneration(RegenerationOption.Manual)]
	[Transaction(TransactionMode.Automatic)]
	public class Application : IExternalApplication
	{

		/// <summary>
		/// Filled by GetSettings from the HelpUrl resource; it stays empty until then.
		/// </summary>
		public static string HelpURL = "";
		/// <summary>
		/// Set only on the licensed path, so the document handlers can re-subscribe DocumentChanged
		/// through it.
		/// </summary>
		static UIControlledApplication uiApplication = null;

		/// <summary>
		/// Time-tracking records keyed by the project ID stored in each document's project info. An
		/// entry exists only while a tracked document is open: DocumentOpened and DocumentSavedAs
		/// add entries, DocumentClosing and DocumentSavedAs remove them. The change, save and
		/// save-as handlers index it directly, so they need the entry to be present.
		/// </summary>
		public static Dictionary<string, TimeCount.DataFormat> timerLog = new Dictionary<string, TimeCount.DataFormat>();

		/// <summary>
		/// Static initializers run in textual order, so this path must be set before
		/// ButtonIconsFolder and LMS_DLL_NAME, which are derived from it. It is the assembly every
		/// ribbon button loads its command class from.
		/// </summary>
		private static string AddInPath = typeof(PopisSkladby.Commands).Assembly.Location;
		/// <summary>
		/// Folder of the add-in assembly; it holds the button images and the native license
		/// libraries.
		/// </summary>
		public static string ButtonIconsFolder = Path.GetDirectoryName(Application.AddInPath);
		public static int orderPopisSplitter = 0;
		/// <summary>
		/// Default unit, replaced verbatim by the Unit registry value when that value is present.
		/// </summary>
		public static string Unit = "mm";
		/// <summary>
		/// Set by CheckLicense32 from the license type the native library reports.
		/// </summary>
		public static bool isDemo = false;

		/// <summary>
		/// MAGIC_NUMBER seeds the variable passed to the native check; RET_MAGIC_NUMBER is the
		/// value the check must write back for the license to count.
		/// </summary>
		public const ulong MAGIC_NUMBER = 0x3039;
		public const ulong RET_MAGIC_NUMBER = 0xD431;
		/// <summary>
		/// Defaults only: before CheckLicense32 reads them, GetSettings replaces both the library
		/// path and its expected CRC32 according to language and process bitness.
		/// </summary>
		public static string LMS_DLL_NAME = ButtonIconsFolder + @"\lmsdll_CZ_64.dll";
		public static ulong LMS_DLL_CRC = 3086724706UL;

		/// <summary>
		/// Holds the door updater created by the most recent RegisterDoorUpdater call.
		/// </summary>
		public static Dvere.DoorUpdater updater;

		/// <summary>
		/// Both are set in GetSettings; GetResourceString returns marker text while either is
		/// unset.
		/// </summary>
		public static CultureInfo currentCulture;
		public static ResourceManager LocalizationManager;

		/// <summary>
		/// Order matters. GetSettings first fills the culture, resource manager, units and license
		/// DLL choice, and each plugin then receives its own copy of those settings. The license
		/// result picks between a minimal ribbon and the full add-in. Only the licensed path
		/// subscribes to document events, so without a license no updaters are registered and no
		/// time is tracked.
		/// </summary>
		public Result OnStartup(UIControlledApplication application)
		{
			GetSettings();

			// GetSettingsDictionary builds a new dictionary on each call, so the three plugins do
			// not share one instance.
			FamilyDownloaderPlugin.ApplicationFamilyDownloaderPlugin.OnStartupWelneVia(application, "FamilyDownloaderPlugin.Resources.LocalResource", GetSettingsDictionary());
			RevitCasua.CasuaApplication.OnStartupWelneVia(application, "RevitCasua.Resources.LocalResource", GetSettingsDictionary());
			ScaleMinerPlugin.ApplicationScaleMinerPlugin.OnStartupWelneVia(application, "ScaleMinerPlugin.Resources.LocalResource", GetSettingsDictionary());

			if (!CheckLicense32())
			{
				List<RibbonPanel> ribbons = application.GetRibbonPanels();
				string tabName = "RaldeRio";

				// CreateRibbonTab throws when a tab with that name already exists, so the error is
				// ignored and the existing tab is used.
				try
				{
					application.CreateRibbonTab(tabName);
				}
				catch { }

				RibbonPanel ribbonPanel = application.CreateRibbonPanel(tabName, "3D");
				// The unlicensed path offers only this button, labelled through the resource
				// manager directly instead of GetResourceString.
				PushButton anaglyfCommand = ribbonPanel.AddItem(new PushButtonData("Anaglyf", LocalizationManager.GetString("Anaglyf", currentCulture),
							Application.AddInPath, "WelneVia.Anaglyf.CommandAnaglyf")) as PushButton;
				anaglyfCommand.ToolTip = LocalizationManager.GetString("Anaglyf message", currentCulture);
				anaglyfCommand.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\anaglyf.png"));

				return Result.Succeeded;
			}
			else
			{
				uiApplication = application;

				// DocumentChanged is not subscribed here; the open and create handlers attach it
				// once a document exists.
				try
				{
					application.ControlledApplication.DocumentOpened += ControlledApplication_DocumentOpened;
					application.ControlledApplication.DocumentCreated += ControlledApplication_DocumentCreated;
					application.ControlledApplication.DocumentSaved += ControlledApplication_DocumentSaved;
					application.ControlledApplication.DocumentSavedAs += ControlledApplication_DocumentSavedAs;
					application.ControlledApplication.DocumentClosing += ControlledApplication_DocumentClosing;

					CreateRibbonPanel(application);

					return Result.Succeeded;
				}
				catch (Exception ex)
				{
					// Any exception from subscribing or from building the ribbon is shown with its
					// full text, and Revit is told the add-in failed to start.
					System.Windows.Forms.MessageBox.Show(ex.ToString(), "Ribbon fail");
					return Result.Failed;
				}
			}
		}

		/// <summary>
		/// Nothing is released on shutdown; the event subscriptions and timerLog are left as they
		/// are.
		/// </summary>
		public Result OnShutdown(UIControlledApplication application)
		{
			return Result.Succeeded;
		}

		/// <summary>
		/// Drops the closing document's time record so that a later reopen can add it again with
		/// Dictionary.Add. Removing a missing key does nothing, so untracked projects pass through.
		/// </summary>
		private void ControlledApplication_DocumentClosing(object sender, DocumentClosingEventArgs e)
		{
			ProjectInfo projectInfo = ProjectInfo.ReadProjectInfo(e.Document);

			if (projectInfo != null)
			{
				//Nacte project info
				string projectID = projectInfo.projectID;
				timerLog.Remove(projectID);
			}
		}

		/// <summary>
		/// Runs after Revit has written the new file. When tracking is on, the record under the
		/// current ID is written into the document and also registered under a newly generated ID,
		/// so the log already holds it under the ID the document may be about to carry.
		/// </summary>
		private void ControlledApplication_DocumentSavedAs(object sender, DocumentSavedAsEventArgs e)
		{
			//Nacte Project Info z doc
			ProjectInfo projectInfo = ProjectInfo.ReadProjectInfo(e.Document);
			if (projectInfo != null)
			{

				//projectID v item je jako u documentu. Kdybychom project ID nenahradili tak se propojime s tim dokumentem

				string newprojectID = Guid.NewGuid().ToString();
				if (projectInfo.trackingEnabled)
				{

					// Indexing requires that DocumentOpened already logged this ID; an unknown ID
					// throws KeyNotFoundException.
					TimeCount.DataFormat timeData = timerLog[projectInfo.projectID];

					TimeCount.RWData rw = new TimeCount.RWData(e.Document);
					rw.Save(timeData);

					// Dictionary.Add throws if the new ID is already present.
					timerLog.Add(newprojectID, timeData);
				}

				// Only a true Save As copy gets a fresh project ID, so it stops sharing a time log
				// and project info with the document it was copied from. An empty OriginalPath
				// keeps the existing ID. The old ID's entry is dropped, as the document now goes by
				// the new one, so reopening the original adds it again in DocumentOpened.
				if (e.OriginalPath != "")
				{
					timerLog.Remove(projectInfo.projectID);
					projectInfo.projectID = newprojectID;
				}
				// Project info is written back in both cases, carrying the new ID only when
				// OriginalPath is non-empty.
				ProjectInfo.SaveProjectInfo(projectInfo, e.Document);
			}
		}

		/// <summary>
		/// Adds elapsed work time to the project's active session on each model change. Time since
		/// the previous change counts automatically when it is within delayTimeCounter minutes; a
		/// longer gap counts only if the user answers Yes. Example: last change at 10:00, delay 15,
		/// change at 10:20 gives 20 &gt; 15, so the dialog appears; Yes adds 20 minutes, No adds
		/// nothing. A change at 10:05 adds 5 minutes without asking.
		/// </summary>
		private void ControlledApplication_DocumentChanged(object sender, DocumentChangedEventArgs e)
		{
			//to se nevola kdyz není aktivní projektový soubor a nemelo by se to volat...
			if (File.Exists(e.GetDocument().PathName + ".csinfo") == true)
			{
				// The .csinfo file beside the project path gates tracking, the same test
				// DocumentOpened uses before it creates the log entry.
				ProjectInfo projectInfo = ProjectInfo.ReadProjectInfo(e.GetDocument());
				if (projectInfo != null)
				{
					if (projectInfo.trackingEnabled)
					{
						string projectID = projectInfo.projectID;
						// Needs the entry that DocumentOpened added for this ID.
						TimeCount.DataFormat timeData = timerLog[projectID];
						TimeSpan timespanFromLast = DateTime.Now - timeData.lastDateChange;
						bool arePerformed = false;
						// TotalMinutes is fractional and the test is strict, so a gap of exactly
						// the delay is counted silently and only a longer one prompts.
						if (timespanFromLast.TotalMinutes > projectInfo.delayTimeCounter)
						{
							//Zeptat se jestli pokračovat a čas připočítat
							TaskDialog taskDialogr = new TaskDialog(LocalizationManager.GetString("Sledovani Casu DialogHeadLine", currentCulture))
							{
								TitleAutoPrefix = false,
								MainInstruction = LocalizationManager.GetString("Sledovani Casu Promt", currentCulture).Replace("XX", projectInfo.delayTimeCounter.ToString()),
								CommonButtons = TaskDialogCommonButtons.No | TaskDialogCommonButtons.Yes,
								DefaultButton = Autodesk.Revit.UI.TaskDialogResult.Cancel,

							};
							// Show blocks until the user answers; only Yes leads to the gap being
							// counted.
							TaskDialogResult tResult = taskDialogr.Show();

							if (tResult == TaskDialogResult.Yes)
							{
								//Time se připočítá a zápočet tz lastchange se resetuje
								arePerformed = true;
							}
						}
						else
						{
							arePerformed = true;
						}

						if (arePerformed)
						{
							// The gap goes into both the project total and the active session, and
							// each counted change also raises that session's operation count by
							// one.
							timeData.timeSpend += timespanFromLast;
							timeData.workingSessions[timeData.activeSession].timeSpend += timespanFromLast;
							timeData.workingSessions[timeData.activeSession].operationPerformed++;
						}
						// Reset whether or not the gap was counted, so a declined gap is discarded
						// and the next change measures from now.
						timeData.lastDateChange = DateTime.Now;
						// Stores the record back under the same ID, which keeps the log current
						// whether DataFormat is a reference or a value type.
						timerLog[projectID] = timeData;
					}
				}
			}
		}

		/// <summary>
		/// Writes the in-memory time record into the saved document through RWData, so the
		/// persisted totals match the log at each save. When tracking is on, a log entry must exist
		/// for the project's ID.
		/// </summary>
		private void ControlledApplication_DocumentSaved(object sender, DocumentSavedEventArgs e)
		{
			//zapsat do xml a zapsat do itemu toho
			ProjectInfo projectInfo = ProjectInfo.ReadProjectInfo(e.Document);
			if (projectInfo != null)
			{
				if (projectInfo.trackingEnabled)
				{
					TimeCount.DataFormat timeData = timerLog[projectInfo.projectID];

					TimeCount.RWData rw = new TimeCount.RWData(e.Document);
					rw.Save(timeData);
				}
			}
		}

		/// <summary>
		/// New project documents get the door and room, PopisSkladby and roof-area updaters; family
		/// documents get none of them.
		/// </summary>
		private void ControlledApplication_DocumentCreated(object sender, DocumentCreatedEventArgs e)
		{
			if (!e.Document.IsFamilyDocument)
			{
				//Nacte dveře updater
				RegisterDoorUpdater(e.Document);
				RegisterUpdaterPopisPodlahy(e.Document);
				RegisterNewTimer(e.Document);
				//Nacte roof area updater
				RegisterRoofAreaUpdater(e.Document);
			}

			// Removing the handler before adding it keeps exactly one DocumentChanged subscription
			// however many documents are opened or created; removing a handler that was never
			// added does nothing.
			uiApplication.ControlledApplication.DocumentChanged -= ControlledApplication_DocumentChanged;
			uiApplication.ControlledApplication.DocumentChanged += ControlledApplication_DocumentChanged;
		}

		/// <summary>
		/// Opened projects get the same updaters as created ones, plus the LegendaPodlahy deletion
		/// triggers. If the project has a .csinfo file, its stored time record is loaded, a fresh
		/// session starting now is added under the record's activeSession key, and the record
		/// enters timerLog under the project ID.
		/// </summary>
		private void ControlledApplication_DocumentOpened(object sender, DocumentOpenedEventArgs e)
		{
			if (!e.Document.IsFamilyDocument)
			{
				//Nacte dveře updater
				RegisterDoorUpdater(e.Document);
				RegisterUpdaterPopisPodlahy(e.Document);
				RegisterUpdaterLegendaPodlahy(e.Document);
				//Nacte roof area updater
				RegisterRoofAreaUpdater(e.Document);

			}

			//Přidáno pro případ, že projektový soubor ještě neexistuje a je ve stavu vytvoření (TimeCounter)
			// To se provede jen když bude faktické soubor existovat
			if (File.Exists(e.Document.PathName + ".csinfo") == true)
			{
				//Nacte Project Info z doc
				ProjectInfo projectInfo = ProjectInfo.ReadProjectInfo(e.Document);
				if (projectInfo != null)
				{
					TimeCount.RWData rw = new TimeCount.RWData(e.Document);

					TimeCount.DataFormat timeData = rw.Read();

					TimeCount.SessionInfo newSessionInfo = new TimeCount.SessionInfo();
					newSessionInfo.isNew = true;
					newSessionInfo.operationPerformed = 0;
					newSessionInfo.timeSpend = new TimeSpan(0, 0, 0);
					newSessionInfo.startWorkingTime = DateTime.Now;
					// Dictionary.Add throws if activeSession already names a stored session, so
					// the record read from the document must carry an unused key here.
					timeData.workingSessions.Add(timeData.activeSession, newSessionInfo);

					// Also throws if the same project ID is already in the log, as when two open
					// documents carry one ID.
					timerLog.Add(projectInfo.projectID, timeData);
				}
			}
			else
			{
				//Délat nebudu, je to podchycený v DocChange
			}

			uiApplication.ControlledApplication.DocumentChanged -= ControlledApplication_DocumentChanged;
			uiApplication.ControlledApplication.DocumentChanged += ControlledApplication_DocumentChanged;
		}

		private void RegisterNewTimer(Autodesk.Revit.DB.Document doc)
		{
		}

		/// <summary>
		/// Registers the PopisSkladby updater once per Revit session, then adds this document's
		/// triggers: any change to, or deletion of, walls, floors, ceiling-and-floor elements or
		/// footprint roofs. The class filters are OR-combined, so matching one class is enough.
		/// </summary>
		private void RegisterUpdaterPopisPodlahy(Document document)
		{
			ElementClassFilter wallFilter = new ElementClassFilter(typeof(Wall));

			ElementClassFilter floorFilter = new ElementClassFilter(typeof(Floor));

			ElementClassFilter ceilingAndfloorFilter = new ElementClassFilter(typeof(CeilingAndFloor));

			ElementClassFilter roofFilter = new ElementClassFilter(typeof(FootPrintRoof));

			IList<ElementFilter> filterGroup = new List<ElementFilter>();

			filterGroup.Add(wallFilter);
			filterGroup.Add(floorFilter);
			filterGroup.Add(ceilingAndfloorFilter);
			filterGroup.Add(roofFilter);

			LogicalOrFilter unionFilter = new LogicalOrFilter(filterGroup);

			PopisSkladby.ElementUpdater updater = new PopisSkladby.ElementUpdater(document.Application.ActiveAddInId);

			// Registering an updater ID that is already registered throws, so this check lets the
			// method run for every document while triggers are still added per document. The true
			// argument marks the updater optional, so documents do not demand it when it is
			// absent.
			if (!UpdaterRegistry.IsUpdaterRegistered(updater.GetUpdaterId()))
				UpdaterRegistry.RegisterUpdater(updater, true);

			UpdaterRegistry.AddTrigger(updater.GetUpdaterId(), document, unionFilter, Element.GetChangeTypeAny());

			UpdaterRegistry.AddTrigger(updater.GetUpdaterId(), document, unionFilter, Element.GetChangeTypeElementDeletion());

		}

		/// <summary>
		/// Watches only elements the floor legend generated earlier, read from the .cslp file next
		/// to the project. Each described floor with a stored generatedElement id becomes one
		/// watched ElementId, and the updater fires only when those elements are deleted. With no
		/// file or no ids, nothing is registered.
		/// </summary>
		private void RegisterUpdaterLegendaPodlahy(Document document)
		{
			if (File.Exists(document.PathName + ".cslp"))
			{
				List<ElementId> fakticalWatchElements = new List<ElementId>();

				LegendaPodlahy.RWData rw = new LegendaPodlahy.RWData(document);

				LegendaPodlahy.DataFormat legendData = rw.Read();

				foreach (LegendaPodlahy.LegendaPodlahy describedFloor in legendData.describedFloors)
				{
					if (describedFloor.generatedElement.HasValue)
					{
						fakticalWatchElements.Add(new ElementId(describedFloor.generatedElement.Value));
					}
				}

				// Registration and the trigger happen only when at least one id was collected.
				if (fakticalWatchElements.Count > 0)
				{
					LegendaPodlahy.ElementUpdater legendaElementyUpdater = new LegendaPodlahy.ElementUpdater(document.Application.ActiveAddInId);

					if (!UpdaterRegistry.IsUpdaterRegistered(legendaElementyUpdater.GetUpdaterId()))

						UpdaterRegistry.RegisterUpdater(legendaElementyUpdater, true);

					UpdaterRegistry.AddTrigger(legendaElementyUpdater.GetUpdaterId(), document, fakticalWatchElements, Element.GetChangeTypeElementDeletion());
				}
			}
		}

		/// <summary>
		/// Registers two updaters for the document. The door updater fires on any change to, or
		/// addition of, family instances in the Doors category, with both conditions required by
		/// the AND filter. The room updater fires on any change to, or deletion of, spatial
		/// elements. Each updater is registered once per session and triggered per document.
		/// </summary>
		private void RegisterDoorUpdater(Document document)
		{
			//updater registrovani recipients
			ElementClassFilter familyInstanceFilter = new ElementClassFilter(typeof(FamilyInstance));
			ElementCategoryFilter categoryFilter = new ElementCategoryFilter(BuiltInCategory.OST_Doors);
			LogicalAndFilter unionFilter = new LogicalAndFilter(familyInstanceFilter, categoryFilter);
			// A new DoorUpdater replaces the static field on every call, even when an updater with
			// the same ID is already registered.
			updater = new Dvere.DoorUpdater(document.Application.ActiveAddInId);
			if (!UpdaterRegistry.IsUpdaterRegistered(updater.GetUpdaterId()))
				UpdaterRegistry.RegisterUpdater(updater, true);
			UpdaterRegistry.AddTrigger(updater.GetUpdaterId(), document, unionFilter, Element.GetChangeTypeAny());
			UpdaterRegistry.AddTrigger(updater.GetUpdaterId(), document, unionFilter, Element.GetChangeTypeElementAddition());
			//updater pro plochu mistnosti
			ElementFilter roomFilter = new ElementClassFilter(typeof(SpatialElement));
			// SpatialElement is the base class of rooms and the other spatial element classes in
			// the Revit API, so all of them match this filter.
			PlochaMistnosti.RoomUpdater roomUpdater = new PlochaMistnosti.RoomUpdater(document.Application.ActiveAddInId);
			if (!UpdaterRegistry.IsUpdaterRegistered(roomUpdater.GetUpdaterId()))
				UpdaterRegistry.RegisterUpdater(roomUpdater, true);
			UpdaterRegistry.AddTrigger(roomUpdater.GetUpdaterId(), document, roomFilter, Element.GetChangeTypeAny());
			UpdaterRegistry.AddTrigger(roomUpdater.GetUpdaterId(), document, roomFilter, Element.GetChangeTypeElementDeletion());
		}

		/// <summary>
		/// Triggers the PlochaStrechy updater on any change to, or deletion of, elements in the
		/// Roofs category, matched by category rather than by class.
		/// </summary>
		private void RegisterRoofAreaUpdater(Document document)
		{
			ElementCategoryFilter categoryFilter = new ElementCategoryFilter(BuiltInCategory.OST_Roofs);
			PlochaStrechy.PlochaStrechyUpdater roofAreaUpdater = new PlochaStrechy.PlochaStrechyUpdater(document.Application.ActiveAddInId);
			if (!UpdaterRegistry.IsUpdaterRegistered(roofAreaUpdater.GetUpdaterId()))
				UpdaterRegistry.RegisterUpdater(roofAreaUpdater, true);
			UpdaterRegistry.AddTrigger(roofAreaUpdater.GetUpdaterId(), document, categoryFilter, Element.GetChangeTypeAny());
			UpdaterRegistry.AddTrigger(roofAreaUpdater.GetUpdaterId(), document, categoryFilter, Element.GetChangeTypeElementDeletion());
		}

		//-----------------------Licence Manager----------------------------

		[UnmanagedFunctionPointer(CallingConvention.StdCall, CharSet = CharSet.Auto)]
		public delegate bool LMS_CRC2(out ulong iCRC);

		/// <summary>
		/// These delegate types give managed signatures to exports of the native license library,
		/// and CheckLicense32 binds them through GetProcAddress. LMS_Check reports success and
		/// writes a number back through iMagicNumber, which the caller compares with
		/// RET_MAGIC_NUMBER.
		/// </summary>
		[UnmanagedFunctionPointer(CallingConvention.StdCall, CharSet = CharSet.Auto)]
		public delegate bool LMS_Check(String strAppName, String strGUID, int iVersion, String strInfo, out ulong iMagicNumber, String strProductUrl);

		[UnmanagedFunctionPointer(CallingConvention.StdCall, CharSet = CharSet.Auto)]
		public delegate bool LMS_DEMO_Check(String strAppName, String strGUID, out ulong iMagicNumber, out int iTotal, out int iRemain, out int iStat, int trialPeriod);

		[UnmanagedFunctionPointer(CallingConvention.StdCall, CharSet = CharSet.Auto)]
		public delegate int LMS_GetLicStat();

		/// <summary>
		/// CheckLicense32 treats a result of 3 from this call as a demo license.
		/// </summary>
		[UnmanagedFunctionPointer(CallingConvention.StdCall, CharSet = CharSet.Auto)]
		public delegate int LMS_GetLicType();

		/// <summary>
		/// Chooses language, units and license library, then loads resources. Czech is picked when
		/// any preloaded keyboard layout matches one of the two layout IDs below, and an explicit
		/// Lang registry value overrides that guess either way: cs-CZ means Czech, any other value
		/// means English. Example: a Czech keyboard with Lang set to en-US yields English.
		/// </summary>
		public void GetSettings()
		{
			//Check nastaveni jazyku
			RegistryKey rk = Microsoft.Win32.Registry.CurrentUser;
			// OpenSubKey returns null when the key is absent; the next line expects it to exist.
			RegistryKey subKey = rk.OpenSubKey("Keyboard Layout\\Preload");
			String[] keyNames = subKey.GetValueNames();
			bool isCzech = false;
			// The loop keeps going after a match, so isCzech ends true if any one layout matches.
			foreach (String k in keyNames)
			{
				var v = subKey.GetValue(k).ToString();
				//Rozšíření českou lokalizaci o slovenskou klávesnici
				if (v == "00000405" || v == "0000041b")
				{   //České šablony
					isCzech = true;
				}
			}

			//Nastaveni jednotek v mm
			subKey = rk.CreateSubKey("Software\\RaldeRio WelneVia");
			// CreateSubKey opens the add-in's key or creates it, so a first run sees an empty list
			// of value names rather than a null key.
			keyNames = subKey.GetValueNames();

			#region Nastaveni jazyku

			// Contains here is the LINQ extension on the array of value names.
			if (keyNames.Contains("Lang") == true)
			{
				String regLanguage = subKey.GetValue("Lang").ToString();
				if (regLanguage == "cs-CZ")
				{
					isCzech = true;
				}
				else isCzech = false;
			}

			#endregion

			#region Nastaveni jednotek

			if (keyNames.Contains("Unit"))
			{
				String unit = subKey.GetValue("Unit").ToString();
				// Taken as stored, with no check against known units.
				Unit = unit;
			}

			#endregion
			// Only two cultures are possible here: Czech or US English.
			Application.currentCulture = (isCzech) ? new CultureInfo("cs-CZ") : new CultureInfo("en-US");

			//Nastaveni Licence
			if (isCzech)
			{
				// IntPtr.Size is 8 in a 64-bit process and 4 in a 32-bit one. The loaded library
				// has to match the process bitness, and each file has its own expected CRC32.
				if (IntPtr.Size == 8)
				{   //64-bit
					LMS_DLL_NAME = Application.ButtonIconsFolder + @"\lmsdll_CZ_64.dll";
					LMS_DLL_CRC = 3565445828UL;
				}
				else
				{   //32-bit
					LMS_DLL_NAME = Application.ButtonIconsFolder + @"\lmsdll_CZ.dll";
					LMS_DLL_CRC = 3808322104UL;
				}
			}
			else
			{
				if (IntPtr.Size == 8)
				{   //64-bit
					LMS_DLL_NAME = Application.ButtonIconsFolder + @"\lmsdll_EN_64.dll";
					LMS_DLL_CRC = 1309318828UL;
				}
				else
				{   //32-bit
					LMS_DLL_NAME = Application.ButtonIconsFolder + @"\lmsdll_EN.dll";
					LMS_DLL_CRC = 300245418UL;
				}
			}
			// The resource manager must exist before HelpURL is read, since GetResourceString
			// returns marker text while it is null.
			LocalizationManager = new ResourceManager("WelneVia.Messages", typeof(Application).Assembly);
			HelpURL = GetResourceString("HelpUrl");
		}
		/// <summary>
		/// Snapshot of the settings handed to the bundled plugins. Values are taken at call time,
		/// so later changes show up only if it is called again.
		/// </summary>
		public Dictionary<string, object> GetSettingsDictionary()
		{
			return new Dictionary<string, object>
			{
				{"HelpUrl", HelpURL},
				{"Units", Unit},
				{"MainLocalizationManager", LocalizationManager},
				{"MainCultureInfo",currentCulture}
			};
		}

		/// <summary>
		/// Returns true only when the library's file checksum matches, its check call succeeds, and
		/// the number written back equals RET_MAGIC_NUMBER; on that path isDemo is set from the
		/// license type. A checksum or returned-number mismatch shows an error box. A failed check
		/// call returns false with no message. An exception inside the try is reported with its
		/// message and gives false.
		/// </summary>
		public bool CheckLicense32()
		{
			// LoadLibrary and GetProcAddress give raw pointers, which
			// GetDelegateForFunctionPointer wraps as callable delegates of the types above.
			IntPtr func = NativeMethods.LoadLibrary(LMS_DLL_NAME);

			IntPtr func1 = NativeMethods.GetProcAddress(func, "LMS_Check");
			LMS_Check check = (LMS_Check)Marshal.GetDelegateForFunctionPointer(func1, typeof(LMS_Check));

			func1 = NativeMethods.GetProcAddress(func, "LMS_GetLicStat");
			LMS_GetLicStat stat = (LMS_GetLicStat)Marshal.GetDelegateForFunctionPointer(func1, typeof(LMS_GetLicStat));

			func1 = NativeMethods.GetProcAddress(func, "LMS_GetLicType");
			LMS_GetLicType type = (LMS_GetLicType)Marshal.GetDelegateForFunctionPointer(func1, typeof(LMS_GetLicType));

			func1 = NativeMethods.GetProcAddress(func, "LMS_DEMO_Check");
			LMS_DEMO_Check license = (LMS_DEMO_Check)Marshal.GetDelegateForFunctionPointer(func1, typeof(LMS_DEMO_Check));

			ulong iMagicNumber = MAGIC_NUMBER;

			try
			{
				// The file on disk is checksummed before any of its functions is called.
				if (CrcCheck())
				{
					String APP_INFO = LocalizationManager.GetString("LMS licence", currentCulture);
					String APP_PRODUCT_URL = LocalizationManager.GetString("LMS app url", currentCulture);
					// The license text and product page strings come from the current culture's
					// resources.
					if (check("Revit Tools 2015", "{f15881e5-57ee-45e7-a1de-872e4e7ff74e}", 8, APP_INFO, out iMagicNumber, APP_PRODUCT_URL))
					{
						// A true return alone is not enough; the number written back must also
						// match.
						if (iMagicNumber == RET_MAGIC_NUMBER)
						{
							int jj = stat();
							int tt = type();
							// Type 3 marks a demo license; every other type is treated as a full
							// license.
							if (tt == 3)
							{
								isDemo = true;
							}
							else
							{
								isDemo = false;
							}
							return true;
						}
						else
						{
							System.Windows.Forms.MessageBox.Show(LocalizationManager.GetString("LMS Error", currentCulture), "Revit Tools", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
							return false;
						}
					}
					else
					{
						return false;
					}
				}
				else
				{
					return false;
				}

			}
			catch (Exception ex)
			{
				System.Windows.Forms.MessageBox.Show(LocalizationManager.GetString("LMS Unknow Error", currentCulture) + "\n" + ex.Message, "Revit Tools", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
				return false;
			}
		}

		//kontrola kontrolniho součtu - CRC
		private static bool CrcCheck()
		{
			// Reads the whole license library into memory, computes its CRC32 with CRCTool and
			// compares it with the value GetSettings chose for this language and bitness. A
			// missing or unreadable file lands in the catch and is reported with the exception
			// message.
			try
			{
				Communication.IO.Tools.CRCTool CRCUtil = new Communication.IO.Tools.CRCTool();
				CRCUtil.Init(Communication.IO.Tools.CRCTool.CRCCode.CRC32);

				byte[] bLMS_DLL = File.ReadAllBytes(LMS_DLL_NAME);

				ulong crc = CRCUtil.crctablefast(bLMS_DLL);
				if (crc == LMS_DLL_CRC)
				{
					return true;
				}
				else
				{
					System.Windows.Forms.MessageBox.Show(LocalizationManager.GetString("LMS Error", currentCulture), "Revit Tools", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
					return false;
				}

			}
			catch (Exception ex)
			{
				System.Windows.Forms.MessageBox.Show(LocalizationManager.GetString("LMS Unknow Error", currentCulture) + "\n" + ex.Message, "Revit Tools", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
				return false;
			}
		}

		//-----------------------End Licence Manager----------------------------
		/// <summary>
		/// 0 parametrů = 1 parametr, 1 parametr = N parametrů
		/// </summary>
		/// <param name="key"></param>
		/// <param name="param"></param>
		/// <returns></returns>
		public static String GetResourceString(string key, params string[] param)
		{
			// Looks up key in the current culture and, when parameters are given, formats them
			// into it. When the resource manager or culture passes no NotNull check, or the lookup
			// or formatting throws, the result is the marker #Resouce(key)!. Example: a resource
			// 'Delay {0} min' with param '15' gives 'Delay 15 min'; with no params the braces come
			// back unformatted.
			String strOut = String.Empty;
			if (LocalizationManager.NotNull() && currentCulture.NotNull())
			{
				try
				{
					if (param.NotNull() && param.Count() > 0)
					{
						strOut = LocalizationManager.GetString(key, currentCulture);
						strOut = string.Format(strOut, param);
					}
					else
					{
						// GetString returns null for an unknown key, so without parameters a
						// missing key yields null rather than the marker; with parameters,
						// string.Format rejects the null and the marker is returned.
						strOut = LocalizationManager.GetString(key, currentCulture);
					}
				}
				catch { strOut = "#Resouce(" + key + ")!"; }
			}
			else
			{
				strOut = "#Resouce(" + key + ")!";
			}
			return strOut;
		}

		/// <summary>
		/// Creates Revit ribbon panel with buttons
		/// </summary>
		/// <param name="application">Interface for UIControlledApplication, used to
		/// customize Revit user interface and also provides listeners for several event
		/// types and the application lifecycle</param>
		public void CreateRibbonPanel(UIControlledApplication application)
		{
			// Builds the full ribbon on one tab: the Projekt, filter, Potrubí, Podlahy, Poznamky,
			// Místnosti, Online and Setup panels, labelled through GetResourceString. Each button
			// names a command class in this assembly by full name and links a topic in the CHM
			// help as HelpUrl plus an anchor. Items appear in the order they are added to each
			// panel, not in source order across panels.
			List<RibbonPanel> ribbons = application.GetRibbonPanels();
			string tabName = "RaldeRio";

			try
			{
				application.CreateRibbonTab(tabName);
			}
			catch { }

			// Shared help for the Online panel buttons, which open the help file without an
			// anchor.
			ContextualHelp generalHelp = new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl"));

			//Vytvoření nového panelu pro Revit 2015
			RibbonPanel poznamkyPanel = application.CreateRibbonPanel(tabName, GetResourceString("Projekt"));
			// poznamkyPanel and the poznamkaPanel created further down are two different panels
			// with similar names; check which one an item is added to.
			PushButton timercmd = poznamkyPanel.AddItem(new PushButtonData("Sledování času", GetResourceString("Sledování času"), Application.AddInPath, "TimeCount.Timer")) as PushButton;
			timercmd.ToolTip = GetResourceString("Sledování času description");
			timercmd.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\TimeCounter.png"));
			timercmd.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#JobTrack"));

			PushButton addPrubeznaReferenceCommand = poznamkyPanel.AddItem(new PushButtonData("Seznam", GetResourceString("Seznam referencí"), Application.AddInPath, "ReferenceList.Commands")) as PushButton;
			addPrubeznaReferenceCommand.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\write-document-icon.png"));
			addPrubeznaReferenceCommand.ToolTip = GetResourceString("Seznam referencí description");
			addPrubeznaReferenceCommand.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#ReferenceList"));

			//------------
			RibbonPanel filtrPanel = application.CreateRibbonPanel(tabName, GetResourceString("filter header"));
			PushButton addFilter = filtrPanel.AddItem(new PushButtonData("filter main", GetResourceString("filter main"),
							Application.AddInPath, "RevitTest2015.Filter")) as PushButton;
			addFilter.ToolTip = GetResourceString("filter main description");
			addFilter.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\filter.png"));
			addFilter.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#Filtr"));

			// Added to the Projekt panel, not the filter panel created just above, so it follows
			// the reference list button there.
			PushButton copysheet = poznamkyPanel.AddItem(new PushButtonData("CopySheet", GetResourceString("CopySheet"),
							Application.AddInPath, "CopySheet.CopySheetCommand")) as PushButton;
			copysheet.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\copysheet.png"));
			copysheet.ToolTip = GetResourceString("CopySheet description");
			copysheet.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#CopySheet"));

			// The same command as on the unlicensed 3D panel, placed here on the Projekt panel.
			PushButton anaglyfCommand = poznamkyPanel.AddItem(new PushButtonData("Anaglyf", GetResourceString("Anaglyf"),
							AddInPath, "WelneVia.Anaglyf.CommandAnaglyf")) as PushButton;
			anaglyfCommand.ToolTip = GetResourceString("Anaglyf message");
			anaglyfCommand.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\anaglyf.png"));
			anaglyfCommand.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#Anaglyf"));

			//Vytvoření nového panelu pro Revit 2015
			RibbonPanel potrubiPanel = application.CreateRibbonPanel(tabName, GetResourceString("Potrubí"));
			PushButton SplitDuct = potrubiPanel.AddItem(new PushButtonData("Rozdělení", GetResourceString("Potrubí Rozdělení"), Application.AddInPath, "DuctSplitter.Splitter")) as PushButton;
			SplitDuct.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\splitter.png"));
			SplitDuct.ToolTip = GetResourceString("Potrubí Rozdělení description");
			SplitDuct.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#SplitDuct"));

			// Push button names need only be unique within their panel, so this name appears again
			// on the Místnosti panel.
			PushButton Renumber = potrubiPanel.AddItem(new PushButtonData("Přečíslování", GetResourceString("Potrubí Přečíslování"), Application.AddInPath, "DuctSplitter.PopisKonce")) as PushButton;
			Renumber.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\popis.png"));
			Renumber.ToolTip = GetResourceString("Potrubí Přečíslování description");
			Renumber.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#RenumberDuct"));

			PushButton AddIzolace = potrubiPanel.AddItem(new PushButtonData("Izolace potrubí", GetResourceString("IzolacePotrubi"), Application.AddInPath, "Optimal.CommandCreateIzolace")) as PushButton;
			AddIzolace.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\addIzolace.png"));
			AddIzolace.ToolTip = GetResourceString("IzolacePotrubi Popis");
			AddIzolace.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#InsulationDuct"));

			PushButton PopisIzolace = potrubiPanel.AddItem(new PushButtonData("Popis potrubí", GetResourceString("PopisPotrubi"), Application.AddInPath, "Optimal.CommandAnnotate")) as PushButton;
			PopisIzolace.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\PopisPotrubi.png"));
			PopisIzolace.ToolTip = GetResourceString("PopisPotrubi Popis");
			PopisIzolace.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#DescribeDuct"));

			PushButton smerponsobini = potrubiPanel.AddItem(new PushButtonData("Směr potrubí", GetResourceString("SmerPotrubi"), Application.AddInPath, "Optimal.CommandKoncePotrubi")) as PushButton;
			smerponsobini.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\smerproudeni.png"));
			smerponsobini.ToolTip = GetResourceString("SmerPotrubi Popis");
			smerponsobini.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#DirectionDuct"));

			PushButton tloustkaponsobini = potrubiPanel.AddItem(new PushButtonData("Tloustka potrubí", GetResourceString("Tloustkapotrubi"), Application.AddInPath, "Tloustkatrubky.SirkaTrubky")) as PushButton;
			tloustkaponsobini.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\TloustkaPotrubi.png"));
			tloustkaponsobini.ToolTip = GetResourceString("Tloustkapotrubi Popis");
			tloustkaponsobini.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#WidthDuct"));

			//--------
			//Podlahy panel
			RibbonPanel podlahaPanel = application.CreateRibbonPanel(tabName, GetResourceString("Podlahy"));
			PushButton pmistnosti = podlahaPanel.AddItem(new PushButtonData("Podlahy v Místnosti", GetResourceString("Podlahy v Místnosti"),
							AddInPath, "PodlahyvMistnosti.Command")) as PushButton;

			pmistnosti.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\podlahyvmistnosti.png"));
			pmistnosti.ToolTip = GetResourceString("Podlahy v Místnosti description");
			pmistnosti.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#FloorRoom"));

			//----
			//Poznámkový pruh Panel

			RibbonPanel poznamkaPanel = application.CreateRibbonPanel(tabName, GetResourceString("Poznamky"));

			// These PushButtonData items are not added directly; they become the drop-down entries
			// of the split button built after them.
			PushButtonData addDimensionChainCommand = new PushButtonData("Průběžná",
				GetResourceString("Průběžná"),
				Application.AddInPath, "Dimension.DimensionLine2");
			addDimensionChainCommand.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\IconPrubezna.png"));
			addDimensionChainCommand.ToolTip = GetResourceString("Průběžná description");
			addDimensionChainCommand.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#Dimension"));

			PushButtonData addPipeDimensionCommand = new PushButtonData("KotaZedPotrubi",
				GetResourceString("KotaZedPipe"),
				Application.AddInPath, "RevitTest2015.CommandKotyPotrubi");
			addPipeDimensionCommand.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\KotaZedPipe.png"));
			addPipeDimensionCommand.ToolTip = GetResourceString("KotaZedPipe description");
			addPipeDimensionCommand.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#DimensionDuct"));

			PushButtonData wallDimensionCommand = new PushButtonData("Zeď",
				GetResourceString("Zeď"),
				Application.AddInPath, "Dimension.DimensionWalls");
			wallDimensionCommand.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\IconWall.png"));
			wallDimensionCommand.ToolTip = GetResourceString("Zeď description");
			wallDimensionCommand.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#DimensionWall"));  

			SplitButtonData splitButtonData3 = new SplitButtonData("splitButton2", GetResourceString("Průběžná"));
			splitButtonData3.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#Dimension"));

			// AddPushButton needs the SplitButton returned by AddItem, so the split button is
			// placed on the panel first and filled afterwards.
			SplitButton splitButton3 = poznamkaPanel.AddItem(splitButtonData3) as SplitButton;
			splitButton3.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#Dimension"));
			splitButton3.AddPushButton(addDimensionChainCommand);
			splitButton3.AddPushButton(addPipeDimensionCommand);
			splitButton3.AddPushButton(wallDimensionCommand);

			//------------------------------------------

			PushButtonData dverecommand = new PushButtonData("Dveře",
				GetResourceString("Dveře"),
				Application.AddInPath, "Dvere.Command");
			dverecommand.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\dvere.png"));
			dverecommand.ToolTip = GetResourceString("Dveře description");
			dverecommand.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#DoorOpening"));

			// The disable and enable entries run the door updater switch commands; the setup entry
			// reuses the main door icon and tooltip.
			PushButtonData dverecommandDisable = new PushButtonData("DveřeDisableUpdater",
				GetResourceString("Dveře disable"),
				Application.AddInPath, "Dvere.DisableUpdater");
			dverecommandDisable.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\dvere_disable.png"));
			dverecommandDisable.ToolTip = GetResourceString("Dveře description disable");
			dverecommandDisable.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#DoorOpening"));

			PushButtonData dverecommandEnable = new PushButtonData("DveřeEnableUpdater",
				GetResourceString("Dveře enable"),
				Application.AddInPath, "Dvere.EnableUpdater");
			dverecommandEnable.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\dvere_enable.png"));
			dverecommandEnable.ToolTip = GetResourceString("Dveře description enable");
			dverecommandEnable.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#DoorOpening"));

			PushButtonData dverecommandSetup = new PushButtonData("DveřeSetup",
				GetResourceString("Dvere Setup"),
				Application.AddInPath, "Dvere.CommandDvereSetup");
			dverecommandSetup.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\dvere.png"));
			dverecommandSetup.ToolTip = GetResourceString("Dveře description");
			dverecommandSetup.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#DoorOpening"));

			SplitButtonData splitButtonData1 = new SplitButtonData("splitButton1", GetResourceString("Dveře"));

			SplitButton splitButton1 = poznamkaPanel.AddItem(splitButtonData1) as SplitButton;
			splitButton1.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#DoorOpening"));
			splitButton1.AddPushButton(dverecommand);
			splitButton1.AddPushButton(dverecommandDisable);
			splitButton1.AddPushButton(dverecommandEnable);
			splitButton1.AddPushButton(dverecommandSetup);

			//------------------------------------------

			PushButtonData popisSkladbyCommand = new PushButtonData("Popis skladby",
				GetResourceString("Popis skladby"),
				Application.AddInPath, "PopisSkladby.Commands");
			popisSkladbyCommand.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\PopisSkladby.png"));
			popisSkladbyCommand.ToolTip = GetResourceString("Skladba desctiption");
			popisSkladbyCommand.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#Structure"));

			PushButtonData popisSkladbyCommandSetup = new PushButtonData("Popis skladby setup",
				GetResourceString("Popis skladby Setup"),
				Application.AddInPath, "PopisSkladby.CommandSetup");
			popisSkladbyCommandSetup.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\PopisSkladby.png"));
			popisSkladbyCommandSetup.ToolTip = GetResourceString("Skladba desctiption");
			popisSkladbyCommandSetup.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#Structure"));

			// Split button names must differ within a panel, so each has its own internal name
			// even where the visible text repeats, as with the two Legenda split buttons.
			SplitButtonData splitButtonData4 = new SplitButtonData("splitButton111", GetResourceString("Popis skladby"));

			SplitButton splitButton4 = poznamkaPanel.AddItem(splitButtonData4) as SplitButton;
			splitButton4.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#Structure"));
			splitButton4.AddPushButton(popisSkladbyCommand);
			splitButton4.AddPushButton(popisSkladbyCommandSetup);
			//------------------------------------------
			PushButtonData legendaPodlahy = new PushButtonData("Legenda",
				GetResourceString("Legenda"),
				Application.AddInPath, "LegendaPodlahy.CreateLegend");
			legendaPodlahy.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\LegendaPodlahy.png"));
			legendaPodlahy.ToolTip = GetResourceString("Legenda description");
			legendaPodlahy.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#Legend"));

			PushButtonData legendaZdi = new PushButtonData("legenda zdi",
				GetResourceString("legenda zdi"),
				Application.AddInPath, "LegendaZdi.CommandLegendaZdi");
			legendaZdi.ToolTip = GetResourceString("legenda zdi message");
			legendaZdi.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\LegendaZdi.png"));
			legendaZdi.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#LegendWall"));

			PushButtonData legendaPrvku = new PushButtonData("LegendaPrvku",
				GetResourceString("LegendaPrvku"),
				Application.AddInPath, "LegendaPrvku.WindowLegend");
			legendaPrvku.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\LegendaPrvku.png"));
			legendaPrvku.ToolTip = GetResourceString("LegendaPrvku description");
			legendaPrvku.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#LegendElement"));

			#region refactoring - nahrazeno pro ScaleMinerPlugin

#pragma warning disable CS0219 // Variable is assigned but its value is never used
			// The plugin's own helper creates the scale button and adds it to the panel; only the
			// panel, help link, name, text and tooltip come from here.
			PushButton scaleButton = ScaleMinerPlugin.CommandScaleMinerPlugin.CreatePushButton(
				 poznamkaPanel,
				 new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#LegendType"),
				"Měřítka"
				, GetResourceString("Měřítka")
				, GetResourceString("Měřítka description"));
#pragma warning restore CS0219 // Variable is assigned but its value is never used

			#endregion

			SplitButtonData splitButtonData = new SplitButtonData("splitButton3", GetResourceString("Legenda"));

			SplitButton splitButton = poznamkaPanel.AddItem(splitButtonData) as SplitButton;
			splitButton.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#Legend"));
			splitButton.AddPushButton(legendaPodlahy);
			splitButton.AddPushButton(legendaZdi);
			splitButton.AddPushButton(legendaPrvku);
			#region refactoring - nahrazeno pro RevitCasua
#pragma warning disable CS0219
			// Here the target is the legend split button, so the RevitCasua button joins its
			// drop-down after the three entries above.
			PushButton legendTypeCommand = RevitCasua.LegendCommand.CreatePushButton(splitButton,
																										new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#LegendType"),
																										 "Legenda Typu"
																									   , GetResourceString("LegendaTypu")
																									   , GetResourceString("LegendaTypu description"));

#pragma warning restore CS0219

			#endregion

			PushButtonData copySheduleCommand = new PushButtonData("CopySchedule",
				GetResourceString("CopySchedule main"),
				Application.AddInPath, "RevitTest2015.CommandCopySchedules");
			copySheduleCommand.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\scheduletoexcel.png"));
			copySheduleCommand.ToolTip = GetResourceString("CopySchedule description");
			copySheduleCommand.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#ImportSchedule"));

			PushButtonData importSheduleCommand = new PushButtonData("ImportSchedule",
				GetResourceString("ImportSchedule main"),
				Application.AddInPath, "WelneVia.CommandImportSchedule");
			importSheduleCommand.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\schedulefromexcel.png"));
			importSheduleCommand.ToolTip = GetResourceString("ImportSchedule description");
			importSheduleCommand.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#ImportSchedule"));

			// The schedule export and import split button reuses the Legenda label under its own
			// internal name.
			SplitButtonData splitButtonData2 = new SplitButtonData("splitButton10", GetResourceString("Legenda"));

			SplitButton splitButton2 = poznamkaPanel.AddItem(splitButtonData2) as SplitButton;
			splitButton2.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#Legend"));
			splitButton2.AddPushButton(copySheduleCommand);
			splitButton2.AddPushButton(importSheduleCommand);

			//------------------------------------------

			PushButton textReplace = poznamkaPanel.AddItem(new PushButtonData("TextReplace", GetResourceString("TextReplace"),
							Application.AddInPath, "TextReplace.CommandText")) as PushButton;
			textReplace.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\TextReplace.png"));
			textReplace.ToolTip = GetResourceString("TextReplace description");
			textReplace.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#TextReplace"));

			//Vytvoření nového panelu

			//Místnosti Panel
			RibbonPanel mistPanel = application.CreateRibbonPanel(tabName, GetResourceString("Místnosti"));
			PushButton precislovaniMistnosti = mistPanel.AddItem(new PushButtonData("Přečíslování", GetResourceString("Přečíslování"),
							Application.AddInPath, "Precislovani.Command")) as PushButton;
			precislovaniMistnosti.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\precislovani.png"));
			precislovaniMistnosti.ToolTip = GetResourceString("Přečíslování description");
			precislovaniMistnosti.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#RenumberRoom"));

			PushButton plochaMistnosti = mistPanel.AddItem(new PushButtonData("Plocha", GetResourceString("PlochaMistnosti"), AddInPath, "PlochaMistnosti.Command")) as PushButton;
			plochaMistnosti.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\Plocha.png"));
			plochaMistnosti.ToolTip = GetResourceString("Plocha description");
			plochaMistnosti.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#AreaRoom"));

			PushButton plochaMistnostiList = mistPanel.AddItem(new PushButtonData("SeznamMistnosti", GetResourceString("SeznamMistnosti"), AddInPath, "PlochaMistnosti.CommandRoomList")) as PushButton;
			plochaMistnostiList.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\Plochy.png"));
			plochaMistnostiList.ToolTip = GetResourceString("SeznamMistnosti description");
			plochaMistnostiList.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#ListRoom"));

			// Added to the Poznamky panel, although it comes after the Místnosti panel in the
			// code.
			PushButton plochastrechy = poznamkaPanel.AddItem(new PushButtonData("plocha strechy", GetResourceString("plocha strechy"),
							AddInPath, "PlochaStrechy.CommandPlochaStrechy")) as PushButton;
			plochastrechy.ToolTip = GetResourceString("plocha strechy message");
			plochastrechy.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\PlochaStrechy.png"));
			plochastrechy.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#AreaRoof"));

			//Help panel
			RibbonPanel help = application.CreateRibbonPanel(tabName, GetResourceString("Online"));

			//Help tlačítka
			PushButton helpbutton = help.AddItem(new PushButtonData("Nápověda", GetResourceString("Nápověda"), AddInPath, "WelneVia.Online.Napoveda")) as PushButton;
			helpbutton.ToolTip = GetResourceString("Nápověda description");
			helpbutton.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\CSplus-Help.png"));
			helpbutton.SetContextualHelp(generalHelp);

			#region refactoring - nahrazeno pro FamilyDownloaderPlugin
			// The family library button is created by its plugin on the Online panel.
			PushButton downloader = FamilyDownloaderPlugin.CommandFamilyDownloaderPlugin.CreatePushButton(
				 help,
				 new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#FamilyDownloader"),
				 "Knihovna rodin",
				 GetResourceString("Knihovna rodin"),
				 GetResourceString("Knihovna rodin description"));
			#endregion

			// The helpdesk button exists only for the Czech culture chosen in GetSettings.
			if (currentCulture.TextInfo.CultureName == "cs-CZ")
			{
				PushButton helpdesk = help.AddItem(new PushButtonData("Helpdesk", GetResourceString("Helpdesk"), AddInPath, "WelneVia.Online.HelpDesk")) as PushButton;
				helpdesk.ToolTip = GetResourceString("Helpdesk description");
				helpdesk.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\helpdesk.png"));
				helpdesk.SetContextualHelp(generalHelp);
			}

			//------
			//Licence panel
			RibbonPanel licencePanel = application.CreateRibbonPanel(tabName, GetResourceString("Setup"));

			//Licence tlačítka
			PushButton licenceSettings = licencePanel.AddItem(new PushButtonData("Setup", GetResourceString("Setup"),
							AddInPath, "WelneVia.Setup.Command")) as PushButton;
			// The Setup panel is created last, so it sits last on the tab.
			licenceSettings.ToolTip = GetResourceString("Setup description");
			licenceSettings.LargeImage = new System.Windows.Media.Imaging.BitmapImage(new Uri(Application.ButtonIconsFolder + "\\Setup.png"));
			licenceSettings.SetContextualHelp(new ContextualHelp(ContextualHelpType.ChmFile, GetResourceString("HelpUrl") + "#Setup"));
		}

	}
}
