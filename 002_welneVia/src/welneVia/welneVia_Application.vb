' Builds the add-in's ribbon when Revit starts and supplies two of the commands its buttons run.
' Revit calls ShowRibbon.OnStartup once. It reads a language code from the settings file into the
' shared lang_NAME, then builds three ribbon panels of push buttons, vertical stacks and one
' pulldown. Each button points by class name into this same assembly. Button icons are PNG files
' embedded as manifest resources and are decoded by GetImageStream. Tool_About opens the about
' form, whose constructor turns lang_NAME into the UI culture, and Tool_Help opens the help file
' that sits next to the DLL.
Imports System.IO
Imports System.Xml
Imports System.Reflection

Imports Autodesk.Revit
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.Exceptions

Namespace welneVia
	''' <summary>
	''' WelneVia Application creating Ribbon Panels at Revit Startup.
	''' </summary>
	<Transaction(TransactionMode.Automatic), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.NoCommandData)> _
	Public Class ShowRibbon
		Implements IExternalApplication

		''' <summary>
		''' Revit calls this once per session. A single Try wraps every step, so a failure anywhere
		''' shows one generic message box and reports Result.Failed to Revit. The exception text is
		''' dropped, so a maintainer must debug to find which button failed. Panels are filled in a
		''' fixed order: one large button, then two stacks of three on the first panel, then one
		''' stack on each of the other two panels.
		''' </summary>
		Public Function OnStartup(ByVal application As UIControlledApplication) As Result Implements IExternalApplication.OnStartup
			Try
				'---------------------------------------------------------------------------------------------------
				'Definitions
				Dim FilenameDll As String = Me.GetType.Assembly.Location
				' The help file name at 520 is built the same way: the DLL file name is swapped in
				' the assembly path, so the DLL must be named exactly welneVia.dll. Replace is
				' case-sensitive.
				Dim ImageFile As String = FilenameDll.Replace("welneVia.dll", "welneVia_Toolbar.bmp")
				Dim Pic_Yes_No As Boolean = True
				If Dir(ImageFile) = "" Then Pic_Yes_No = False

				'---------------------------------------------------------------------------------------------------
				'get the Application Language from XML file
				'set the Language to English - default
				Dim allValues As Array = welneVia.xml_Settings.xmlRead_Parameter(False, 5)

				' xmlRead_Parameter returns a two-dimensional array, and the value is read from
				' column 1 of row 1. Any other column bound, such as a missing setting, falls back
				' to "". For example, "de" stores "de". "en", an unknown code, or a missing value
				' all store "", which Tool_About_FORM turns into New CultureInfo(""), the
				' invariant culture.
				If UBound(allValues, 2) = 1 Then
					Dim strLanguage As String = allValues(1, 1)
					Select Case strLanguage
						Case "en"
							lang_NAME = ""
						Case "de"
							lang_NAME = "de"
						Case "fr"
							lang_NAME = "fr"
						Case "hu"
							lang_NAME = "hu"
						Case Else
							lang_NAME = ""
					End Select
				Else
					lang_NAME = ""
				End If

				'---------------------------------------------------------------------------------------------------
				'add Ribbon Panel
				Dim currentPanelName As String = "welneVia"
				' The panel name is also its on-screen title. The two panels created later are
				' made the same way.
				Dim RibbonPanel01 As RibbonPanel = application.CreateRibbonPanel(currentPanelName)

				'---------------------------------------------------------------------------------------------------
				'Button
				Dim currentButtonName1 As String
				Dim currentButtonDescriptor1 As String
				Dim currentButtonToolTip1 As String
				Dim currentButtonFullPath1 As String
				Dim currentButtonIcon1 As String
				Dim currentButtonLargeIcon1 As String

				'---
				currentButtonName1 = myFUNCTION_GetResource("1002_3_UpdateDoors")
				' This button passes the descriptor as the PushButtonData name, which is its
				' internal identifier, and the localized name as its visible text. The later
				' buttons pass them the other way round, but they read the same resource key for
				' both, so the two values match.
				currentButtonDescriptor1 = myFUNCTION_GetResource("1002_1_UpdateDoorProperties")
				currentButtonToolTip1 = myFUNCTION_GetResource("1002_2_UpdateDoorProperties")

				' The command path is the namespace-qualified class name of an IExternalCommand in
				' FilenameDll, such as welneVia.Tool_About below. Renaming or moving a command
				' class without changing this string breaks the button.
				currentButtonFullPath1 = "welneVia.Door_UpdateDoorParameter"
				' These are manifest resource names of embedded PNGs, not file paths. If a name
				' does not match a resource exactly, GetImageStream returns Nothing and the button
				' simply has no icon instead of failing.
				currentButtonIcon1 = "welneVia.Door_UpdateDoorParameter.png"
				currentButtonLargeIcon1 = "welneVia.Door_UpdateDoorParameter_32.png"

				''' <summary>
				''' Update Door Properties
				''' </summary>
				''' <remarks></remarks>
				Dim pushButton1 As PushButton = TryCast(RibbonPanel01.AddItem(New PushButtonData(currentButtonDescriptor1, currentButtonName1, FilenameDll, currentButtonFullPath1)), PushButton)
				pushButton1.ToolTip = currentButtonToolTip1
				pushButton1.Image = GetImageStream(currentButtonIcon1)
				' Only this button gets a 32-pixel LargeImage. It is added alone rather than
				' stacked, so it shows at full height on the panel.
				pushButton1.LargeImage = GetImageStream(currentButtonLargeIcon1)
				' The separator draws a divider between the large door button and the first stack.
				RibbonPanel01.AddSeparator()

				'Button
				Dim currentButtonData2 As PushButtonData
				Dim currentButtonName2 As String
				Dim currentButtonDescriptor2 As String
				Dim currentButtonToolTip2 As String
				Dim currentButtonFullPath2 As String
				Dim currentButtonIcon2 As String

				'---
				currentButtonName2 = myFUNCTION_GetResource("1011_1_CountElements")
				currentButtonDescriptor2 = myFUNCTION_GetResource("1011_1_CountElements")
				currentButtonToolTip2 = myFUNCTION_GetResource("1011_2_CountElements")

				currentButtonFullPath2 = "welneVia.CountElements"
				currentButtonIcon2 = "welneVia.CountElements.png"

				''' <summary>
				''' Button 2 - CountElements
				''' </summary>
				''' <remarks></remarks>
				currentButtonData2 = New PushButtonData(currentButtonName2, currentButtonDescriptor2, FilenameDll, currentButtonFullPath2)
				' Buttons 2 to 4 exist only as PushButtonData until AddStackedItems runs. Every
				' property must be set on the data object before that call, because later edits to
				' the data are not applied to the placed buttons.
				currentButtonData2.ToolTip = currentButtonToolTip2
				currentButtonData2.Image = GetImageStream(currentButtonIcon2)

				'---------------------------------------------------------------------------------------------------
				'Button
				Dim currentButtonData3 As PushButtonData
				Dim currentButtonName3 As String
				Dim currentButtonDescriptor3 As String
				Dim currentButtonToolTip3 As String
				Dim currentButtonFullPath3 As String
				Dim currentButtonIcon3 As String

				'---
				currentButtonName3 = myFUNCTION_GetResource("1012_1_ElementProperties")
				currentButtonDescriptor3 = myFUNCTION_GetResource("1012_1_ElementProperties")
				currentButtonToolTip3 = myFUNCTION_GetResource("1012_2_ElementProperties")

				currentButtonFullPath3 = "welneVia.ElementProperties"
				currentButtonIcon3 = "welneVia.ElementProperties.png"

				''' <summary>
				''' Button 3 - ElementProperties
				''' </summary>
				''' <remarks></remarks>
				currentButtonData3 = New PushButtonData(currentButtonName3, currentButtonDescriptor3, FilenameDll, currentButtonFullPath3)
				currentButtonData3.ToolTip = currentButtonToolTip3
				currentButtonData3.Image = GetImageStream(currentButtonIcon3)

				'---------------------------------------------------------------------------------------------------
				'Button
				Dim currentButtonData4 As PushButtonData
				Dim currentButtonName4 As String
				Dim currentButtonDescriptor4 As String
				Dim currentButtonToolTip4 As String
				Dim currentButtonFullPath4 As String
				Dim currentButtonIcon4 As String

				'---
				currentButtonName4 = myFUNCTION_GetResource("1001_1_CreateSharedParameters")
				currentButtonDescriptor4 = myFUNCTION_GetResource("1001_1_CreateSharedParameters")
				currentButtonToolTip4 = myFUNCTION_GetResource("1001_2_CreateSharedParameters")

				currentButtonFullPath4 = "welneVia.CreateSharedParameter"
				currentButtonIcon4 = "welneVia.CreateSharedParameter.png"

				''' <summary>
				''' Button 4 - Create Shared Parameters
				''' </summary>
				''' <remarks></remarks>
				currentButtonData4 = New PushButtonData(currentButtonName4, currentButtonDescriptor4, FilenameDll, currentButtonFullPath4)
				currentButtonData4.ToolTip = currentButtonToolTip4
				currentButtonData4.Image = GetImageStream(currentButtonIcon4)

				' The three data objects are stacked vertically in argument order, top to bottom,
				' and the returned list follows that same order. The list is not used afterwards.
				Dim listStacked01 As List(Of RibbonItem) = RibbonPanel01.AddStackedItems(currentButtonData2, currentButtonData3, currentButtonData4)
				RibbonPanel01.AddSeparator()

				'Button
				Dim currentButtonData5 As PushButtonData
				Dim currentButtonName5 As String
				Dim currentButtonDescriptor5 As String
				Dim currentButtonToolTip5 As String
				Dim currentButtonFullPath5 As String
				Dim currentButtonIcon5 As String

				'---
				currentButtonName5 = myFUNCTION_GetResource("1021_1_ManageImportedCADs")
				currentButtonDescriptor5 = myFUNCTION_GetResource("1021_1_ManageImportedCADs")
				currentButtonToolTip5 = myFUNCTION_GetResource("1021_2_ManageImportedCADs")

				currentButtonFullPath5 = "welneVia.ManageImportedCAD"
				currentButtonIcon5 = "welneVia.ManageImportedCAD.png"

				''' <summary>
				''' Manage CAD
				''' </summary>
				''' <remarks></remarks>
				currentButtonData5 = New PushButtonData(currentButtonName5, currentButtonDescriptor5, FilenameDll, currentButtonFullPath5)
				currentButtonData5.ToolTip = currentButtonToolTip5
				currentButtonData5.Image = GetImageStream(currentButtonIcon5)

				'---------------------------------------------------------------------------------------------------
				'Button
				Dim currentButtonData6 As PushButtonData
				Dim currentButtonName6 As String
				Dim currentButtonDescriptor6 As String
				Dim currentButtonToolTip6 As String
				Dim currentButtonFullPath6 As String
				Dim currentButtonIcon6 As String

				'---
				currentButtonName6 = myFUNCTION_GetResource("1022_1_UpdateSheetProperties")
				currentButtonDescriptor6 = myFUNCTION_GetResource("1022_1_UpdateSheetProperties")
				currentButtonToolTip6 = myFUNCTION_GetResource("1022_2_UpdateSheetProperties")

				currentButtonFullPath6 = "welneVia.DWG_UpdateSheets"
				currentButtonIcon6 = "welneVia.DWG_UpdateSheets.png"

				''' <summary>
				''' Button - Update Sheet Properties
				''' </summary>
				''' <remarks></remarks>
				currentButtonData6 = New PushButtonData(currentButtonName6, currentButtonDescriptor6, FilenameDll, currentButtonFullPath6)
				currentButtonData6.ToolTip = currentButtonToolTip6
				currentButtonData6.Image = GetImageStream(currentButtonIcon6)

				'---------------------------------------------------------------------------------------------------
				'Stack 2
				Dim currentButtonName7 As String
				Dim currentButtonDescriptor7 As String
				Dim currentButtonToolTip7 As String
				Dim currentButtonIcon7 As String

				'---
				currentButtonName7 = myFUNCTION_GetResource("1033_1_RenumberElements")
				currentButtonDescriptor7 = myFUNCTION_GetResource("1033_1_RenumberElements")
				currentButtonToolTip7 = myFUNCTION_GetResource("1033_2_RenumberElements")

				currentButtonIcon7 = "welneVia.Renumber_Elements.png"
				' PulldownButtonData takes only a name and text, because a pulldown runs no
				' command itself. Its entries are added after it has been placed in the stack.
				Dim PullDown01Data As New Autodesk.Revit.UI.PulldownButtonData(currentButtonDescriptor7, currentButtonName7)
				PullDown01Data.ToolTip = currentButtonToolTip7
				PullDown01Data.Image = GetImageStream(currentButtonIcon7)

				'Add the stacked items to the panel in order
				Dim listStacked02 As List(Of RibbonItem) = RibbonPanel01.AddStackedItems(currentButtonData5, currentButtonData6, PullDown01Data)

				'Get the pulldown from the third position of the stack
				Dim pulldown As PulldownButton = TryCast(listStacked02(2), PulldownButton)

				' The pulldown is read from listStacked02 at index 2 because PullDown01Data was
				' the third argument to AddStackedItems. If the stack order changes, the TryCast
				' yields Nothing, AddPushButton throws, and OnStartup reports Failed.
				Dim currentButtonName8 As String = myFUNCTION_GetResource("1034_1_RenumberDoors")
				Dim currentButtonToolTip8 As String = myFUNCTION_GetResource("1034_2_RenumberDoors")
				Dim currentButtonFullPath8 As String = "welneVia.Renumber_Doors"
				Dim currentButtonIcon8 As String = "welneVia.Renumber_Doors.png"

				' The localized name serves as both identifier and text. The three pulldown
				' entries must therefore get different strings, or adding the second entry with a
				' duplicate name fails.
				Dim data1 As New PushButtonData(currentButtonName8, currentButtonName8, FilenameDll, currentButtonFullPath8)
				Dim btn1 As PushButton = pulldown.AddPushButton(data1)
				btn1.ToolTip = currentButtonToolTip8
				' The pulldown entries set only LargeImage; Image is left unset.
				btn1.LargeImage = GetImageStream(currentButtonIcon8)

				Dim currentButtonName9 As String = myFUNCTION_GetResource("1035_1_RenumberWindows")
				Dim currentButtonToolTip9 As String = myFUNCTION_GetResource("1035_2_RenumberWindows")
				Dim currentButtonFullPath9 As String = "welneVia.Renumber_Windows"
				Dim currentButtonIcon9 As String = "welneVia.Renumber_Windows.png"

				Dim data2 As New PushButtonData(currentButtonName9, currentButtonName9, FilenameDll, currentButtonFullPath9)
				Dim btn2 As PushButton = pulldown.AddPushButton(data2)
				btn2.ToolTip = currentButtonToolTip9
				btn2.LargeImage = GetImageStream(currentButtonIcon9)

				Dim currentButtonName10 As String = myFUNCTION_GetResource("1036_1_RenumberRooms")
				Dim currentButtonToolTip10 As String = myFUNCTION_GetResource("1036_2_RenumberRooms")
				Dim currentButtonFullPath10 As String = "welneVia.Renumber_Rooms"
				Dim currentButtonIcon10 As String = "welneVia.Renumber_Rooms.png"

				Dim data3 As New PushButtonData(currentButtonName10, currentButtonName10, FilenameDll, currentButtonFullPath10)
				Dim btn3 As PushButton = pulldown.AddPushButton(data3)
				btn3.ToolTip = currentButtonToolTip10
				btn3.LargeImage = GetImageStream(currentButtonIcon10)


				'Add Filter Button
				Dim currentButtonData11 As PushButtonData
				Dim currentButtonData12 As PushButtonData
				Dim currentButtonData13 As PushButtonData

				Dim currentButtonTitle11 As String = myFUNCTION_GetResource("1013_1_Filter")
				Dim currentButtonName11 As String = myFUNCTION_GetResource("1013_1_Filter")
				Dim currentButtonToolTip11 As String = myFUNCTION_GetResource("1013_2_Filter")

				Dim currentButtonFullPath11 As String = "welneVia.Filter"
				Dim currentButtonIcon11 As String = "welneVia.RibbonImage.png"

				''' <summary>
				''' Add Filter Button
				''' </summary>
				''' <remarks></remarks>
				currentButtonData11 = New PushButtonData(currentButtonName11, currentButtonTitle11, FilenameDll, currentButtonFullPath11)
				currentButtonData11.ToolTip = currentButtonToolTip11
				currentButtonData11.Image = GetImageStream(currentButtonIcon11)
				currentButtonData12 = New PushButtonData(currentButtonName11, currentButtonTitle11, FilenameDll, currentButtonFullPath11)
				currentButtonData12.ToolTip = currentButtonToolTip11
				currentButtonData12.Image = GetImageStream(currentButtonIcon11)
				currentButtonData13 = New PushButtonData(currentButtonName11, currentButtonTitle11, FilenameDll, currentButtonFullPath11)
				currentButtonData13.ToolTip = currentButtonToolTip11
				currentButtonData13.Image = GetImageStream(currentButtonIcon11)

				'---------------------------------------------------------------------------------------------------
				'Ribbon Panel for 'Excel'
				Dim currentPanelName2 As String = "Export-Import"
				' The second panel holds one stack of three export and import commands.
				Dim RibbonPanel02 As RibbonPanel = application.CreateRibbonPanel(currentPanelName2)

				'Button
				Dim currentButtonData21 As PushButtonData
				Dim currentButtonName21 As String
				Dim currentButtonDescriptor21 As String
				Dim currentButtonToolTip21 As String
				Dim currentButtonFullPath21 As String
				Dim currentButtonIcon21 As String

				'---
				currentButtonName21 = myFUNCTION_GetResource("1031_1_ExportToExcel")
				currentButtonDescriptor21 = myFUNCTION_GetResource("1031_1_ExportToExcel")
				currentButtonToolTip21 = myFUNCTION_GetResource("1031_2_ExportToExcel")

				currentButtonFullPath21 = "welneVia.Excel_Export"
				currentButtonIcon21 = "welneVia.Excel_Export.png"

				''' <summary>
				''' Button - Export to Excel
				''' </summary>
				''' <remarks></remarks>
				currentButtonData21 = New PushButtonData(currentButtonName21, currentButtonDescriptor21, FilenameDll, currentButtonFullPath21)
				currentButtonData21.ToolTip = currentButtonToolTip21
				currentButtonData21.Image = GetImageStream(currentButtonIcon21)

				'---------------------------------------------------------------------------------------------------
				'Button
				Dim currentButtonData22 As PushButtonData
				Dim currentButtonName22 As String
				Dim currentButtonDescriptor22 As String
				Dim currentButtonToolTip22 As String
				Dim currentButtonFullPath22 As String
				Dim currentButtonIcon22 As String

				'---
				currentButtonName22 = myFUNCTION_GetResource("1032_1_ImportRoomsFromExcel")
				currentButtonDescriptor22 = myFUNCTION_GetResource("1032_1_ImportRoomsFromExcel")
				currentButtonToolTip22 = myFUNCTION_GetResource("1032_2_ImportRoomsFromExcel")

				currentButtonFullPath22 = "welneVia.Excel_ImportRoom"
				currentButtonIcon22 = "welneVia.Excel_ImportRoom.png"

				''' <summary>
				''' Button - Import Rooms from Excel
				''' </summary>
				''' <remarks></remarks>
				currentButtonData22 = New PushButtonData(currentButtonName22, currentButtonDescriptor22, FilenameDll, currentButtonFullPath22)
				currentButtonData22.ToolTip = currentButtonToolTip22
				currentButtonData22.Image = GetImageStream(currentButtonIcon22)

				'---------------------------------------------------------------------------------------------------
				'Button
				Dim currentButtonData23 As PushButtonData
				Dim currentButtonName23 As String
				Dim currentButtonDescriptor23 As String
				Dim currentButtonToolTip23 As String
				Dim currentButtonFullPath23 As String
				Dim currentButtonIcon23 As String

				'---
				currentButtonName23 = myFUNCTION_GetResource("1023_1_ExportDWG")
				currentButtonDescriptor23 = myFUNCTION_GetResource("1023_1_ExportDWG")
				currentButtonToolTip23 = myFUNCTION_GetResource("1023_2_ExportDWG")

				currentButtonFullPath23 = "welneVia.DWG_Export"
				currentButtonIcon23 = "welneVia.DWG_Export.png"

				''' <summary>
				''' Button - Export DWG
				''' </summary>
				''' <remarks></remarks>
				currentButtonData23 = New PushButtonData(currentButtonName23, currentButtonDescriptor23, FilenameDll, currentButtonFullPath23)
				currentButtonData23.ToolTip = currentButtonToolTip23
				currentButtonData23.Image = GetImageStream(currentButtonIcon23)

				' The three items are stacked top to bottom in argument order: Excel export, room
				' import, then DWG export.
				Dim listStacked04 As List(Of RibbonItem) = RibbonPanel02.AddStackedItems(currentButtonData21, currentButtonData22, currentButtonData23)

				'---------------------------------------------------------------------------------------------------
				'Ribbon Panel Help/Info
				Dim currentPanelName3 As String = "www.addin-tools.example"
				' The third panel uses a fixed literal as its title instead of a resource lookup.
				Dim RibbonPanel03 As RibbonPanel = application.CreateRibbonPanel(currentPanelName3)

				'Button
				Dim currentButtonData31 As PushButtonData
				Dim currentButtonName31 As String
				Dim currentButtonDescriptor31 As String
				Dim currentButtonToolTip31 As String
				Dim currentButtonFullPath31 As String
				Dim currentButtonIcon31 As String

				'---
				currentButtonName31 = "www.addin-tools.example"
				currentButtonDescriptor31 = "addin-tools.example"
				currentButtonToolTip31 = "Visit www.addin-tools.example"

				currentButtonFullPath31 = "welneVia.Tool_WebLink"
				currentButtonIcon31 = "welneVia.Tool_WebLink.png"

				''' <summary>
				''' Add Web Ribbon Button
				''' </summary>
				''' <remarks></remarks>
				currentButtonData31 = New PushButtonData(currentButtonName31, currentButtonDescriptor31, FilenameDll, currentButtonFullPath31)
				currentButtonData31.ToolTip = currentButtonToolTip31
				currentButtonData31.Image = GetImageStream(currentButtonIcon31)

				'---------------------------------------------------------------------------------------------------
				'Button
				Dim currentButtonData32 As PushButtonData
				Dim currentButtonName32 As String
				Dim currentButtonDescriptor32 As String
				Dim currentButtonToolTip32 As String
				Dim currentButtonFullPath32 As String
				Dim currentButtonIcon32 As String

				'---
				currentButtonName32 = "Help"
				currentButtonDescriptor32 = "Help"
				currentButtonToolTip32 = "welneVia Help"

				currentButtonFullPath32 = "welneVia.Tool_Help"
				currentButtonIcon32 = "welneVia.Tool_Help.png"

				''' <summary>
				''' Add Help Ribbon Button
				''' </summary>
				''' <remarks></remarks>
				currentButtonData32 = New PushButtonData(currentButtonName32, currentButtonDescriptor32, FilenameDll, currentButtonFullPath32)
				currentButtonData32.ToolTip = currentButtonToolTip32
				currentButtonData32.Image = GetImageStream(currentButtonIcon32)

				'---------------------------------------------------------------------------------------------------
				'Button
				Dim currentButtonData33 As PushButtonData
				Dim currentButtonName33 As String
				Dim currentButtonDescriptor33 As String
				Dim currentButtonToolTip33 As String
				Dim currentButtonFullPath33 As String
				Dim currentButtonIcon33 As String

				'---
				currentButtonName33 = myFUNCTION_GetResource("1099_1_About")
				currentButtonDescriptor33 = myFUNCTION_GetResource("1099_1_About")
				currentButtonToolTip33 = myFUNCTION_GetResource("1099_2_About")

				currentButtonFullPath33 = "welneVia.Tool_About"
				currentButtonIcon33 = "welneVia.Tool_About.png"

				''' <summary>
				''' Add About Ribbon Button
				''' </summary>
				''' <remarks></remarks>
				currentButtonData33 = New PushButtonData(currentButtonName33, currentButtonDescriptor33, FilenameDll, currentButtonFullPath33)
				currentButtonData33.ToolTip = currentButtonToolTip33
				currentButtonData33.Image = GetImageStream(currentButtonIcon33)

				' The third panel stacks the web link, Help and About buttons. The About entry
				' runs the Tool_About class defined below.
				Dim listStacked05 As List(Of RibbonItem) = RibbonPanel03.AddStackedItems(currentButtonData31, currentButtonData32, currentButtonData33)

			Catch ex As System.Exception
				' The user sees only this fixed message; ex is not shown or logged.
				MsgBox("welneVia custom Ribbon creation failed!")
				' return Failed
				Return Result.Failed
			End Try

			' return success
			Return Result.Succeeded
		End Function

		''' <summary>
		''' Loads an embedded PNG by its full manifest name, which includes the root namespace
		''' prefix, for example "welneVia.Tool_About.png". A missing name returns Nothing. A
		''' resource that exists but is not a valid PNG makes the decoder throw, and that exception
		''' reaches OnStartup's Catch. Only the first frame of the decoded image is returned.
		''' </summary>
		Private Function GetImageStream(ByVal ImageFullPath As String) As System.Windows.Media.ImageSource

			' Create an assembly object based on the class instance we created in the ribbon.
			Dim imgSrc As System.Reflection.Assembly = Me.GetType().Assembly

			' Define an image stream to hold the image we create.
			Dim imgStream As System.IO.Stream = imgSrc.GetManifestResourceStream(ImageFullPath)

			' if this image does not exist, return "nothing".
			If imgStream Is Nothing Then Return Nothing

			' Create a new PngBitmapDecoder object to decode the image from the stream.
			Dim imgDecoder As System.Windows.Media.Imaging.PngBitmapDecoder = New System.Windows.Media.Imaging.PngBitmapDecoder(imgStream, System.Windows.Media.Imaging.BitmapCreateOptions.PreservePixelFormat, System.Windows.Media.Imaging.BitmapCacheOption.Default)

			' Assign the new bitmap decoder object to the source of the ribbon button.
			GetImageStream = imgDecoder.Frames(0)

		End Function

		''' <summary>
		''' Returns Succeeded straight away.
		''' </summary>
		Public Function OnShutdown(ByVal application As UIControlledApplication) As Result Implements IExternalApplication.OnShutdown
			Return Result.Succeeded
		End Function

	End Class

	''' <summary>
	''' Revit creates this class by the name "welneVia.Tool_About" given to the About button.
	''' Renaming it or changing its namespace detaches that button.
	''' </summary>
	<Transaction(TransactionMode.Automatic), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.NoCommandData)> _
	Public Class Tool_About
		Implements IExternalCommand

		''' <summary>
		''' Open Form to show the About info for welneVia
		''' </summary>
		''' <remarks></remarks>
		Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, _
			ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute

			' The form's constructor applies lang_NAME as the UI culture before
			' InitializeComponent, so its designer text loads in the language chosen at startup.
			' ShowDialog is modal and blocks Revit until the form closes.
			Dim addinForm As New Tool_About_FORM
			addinForm.ShowDialog()

			' Succeeded is returned however the form was closed.
			Return Result.Succeeded
		End Function
	End Class

	''' <summary>
	''' Revit creates this class by the name "welneVia.Tool_Help" given to the Help button.
	''' </summary>
	<Transaction(TransactionMode.Automatic), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.NoCommandData)> _
	Public Class Tool_Help
		Implements IExternalCommand

		''' <summary>
		''' Open Help File for welneVia
		''' </summary>
		''' <remarks></remarks>
		Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
			' Any error in the next three lines jumps to ErrorHandler, so the Result.Succeeded
			' below is reached only when Process.Start returns normally.
			On Error GoTo ErrorHandler
			Dim FilenameDll As String = Me.GetType.Assembly.Location
			' The help file must sit in the same folder as the DLL. For example,
			' ...\Addins\welneVia.dll becomes ...\Addins\welneVia_Help.chm.
			Dim FilenameHelp As String = FilenameDll.Replace("welneVia.dll", "welneVia_Help.chm")
			' Process.Start hands the .chm path to the shell, which opens it with whatever program
			' is associated with that file type.
			Process.Start(FilenameHelp)
			Return Result.Succeeded
ErrorHandler:
			' Error number 5 gets the reinstall message. Any other error shows its number and
			' description so the user can report it.
			Select Case Err.Number
				Case 5
					MsgBox("Help file is missing. Please reinstall welneVia!", MsgBoxStyle.Critical)
				Case Else
					MsgBox("Unable to open Help file. Please try again." & vbCrLf & vbCrLf & "Error: " & Err.Number & " - " & Err.Description)
			End Select

			' The message parameter is left unset, so Revit receives Failed with no text of its
			' own; the box above is the only feedback.
			Return Result.Failed
		End Function
	End Class

End Namespace
