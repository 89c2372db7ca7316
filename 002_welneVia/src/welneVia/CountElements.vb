' Counts Revit elements in the current selection or, when nothing is selected, every non-type
' element of the active document, and shows the result in a dialog. Execute gathers the elements
' and hands each one to myFUNCTION_DoCheck. That function adds the element's area to one of four
' running totals and raises a per-name counter in a shared dictionary, and both collections are
' filled in place by reference. After the loop the totals are scaled by the document's area
' factor, formatted and passed with the counts to CountElements_FORM. Errors raised during the run
' reach the single handler in Execute.
Imports System
Imports System.Math
Imports System.Collections.Generic

Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB

Namespace welneVia
<Transaction(TransactionMode.Automatic)> _
<Regeneration(RegenerationOption.Manual)> _
<Journaling(JournalingMode.NoCommandData)> _
Public Class CountElements : Implements IExternalCommand

	''' <summary>
	''' Returns Succeeded after the dialog closes, and also when CheckKey gives a value below 99, in
	''' which case nothing is counted; Failed comes only from the error handler.
	''' </summary>
	Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
		
		' Errors raised inside myFUNCTION_DoCheck also arrive here, since that function has no
		' handler of its own.
		On Error GoTo ErrorHandler
		
		Dim UIapp As UIApplication = commandData.Application
		Dim UIdoc As UIDocument = UIapp.ActiveUIDocument
		Dim Updoc As Autodesk.Revit.ApplicationServices.Application = UIapp.Application
		Dim Document As Document =  UIdoc.Document
		Dim Selection As ElementSet = UIdoc.Selection.Elements
		Dim thisElement As Element
		Dim ErrorAnswer As Integer
			
		If CheckKey(Updoc) < 99 Then
			Return Result.Succeeded
		End If
		
		' Indexes 1 to 4 hold wall, room, floor and roof totals, in the order myFUNCTION_DoCheck
		' writes them.
		Dim AreaSummaries(4) As Double
		Dim Output_SumAreas(4) As String
		' Keyed by category name, or by element name for elements without a category, with the
		' number of elements seen under that key.
		Dim DictElements As new Dictionary (Of String, Integer)
		Dim iCurrent As Integer = 0
		Dim iAll As Integer = 0
		Dim Selected_Elements As String = ""
		Dim Selected_Elements_comment As String = ""
		Dim Selection_Label As String = ""
											
		' ***** LOOK IF SOMETHING IS SLECTED *****
		If Selection.Size > 0 Then
			
			iAll = Selection.Size
			
			' The label joins this text, a line break and the second resource with {0} replaced by
			' the count, so 12 selected elements put 12 in place of {0}.
			Selected_Elements = myFUNCTION_GetResource("2013_CountSelected")
			Selected_Elements_comment = myFUNCTION_GetResource("2011_IncludeSelection")
			
			Selection_Label = Selected_Elements & vbCrLf _
			& "(" & Selected_Elements_comment.Replace("{0}", iAll.ToString) & ")"
			
			For Each thisElement In Selection

				' iCurrent runs from 1 to iAll and is passed as the element's position in the run.
				iCurrent += 1
				
				myFUNCTION_DoCheck(Document, thisElement, iCurrent, iAll, AreaSummaries, DictElements)

			Next
			
		' ***** COUNT WHOLE DOCUMENT *****
		Else
			
			' True inverts the filter, so the collector passes element instances and leaves out
			' element types.
			Dim CountElementCollectorFilter As new ElementIsElementTypeFilter(True)
			Dim CountElementCollector As new FilteredElementCollector(Document)
			CountElementCollector.WherePasses(CountElementCollectorFilter)
			
			Dim CountIterator As Autodesk.Revit.DB.FilteredElementIterator = _
				CountElementCollector.GetElementIterator()
			' The iterator is walked twice: first only to get the total for the label, then reset
			' again to process each element.
			CountIterator.Reset()
			
			While CountIterator.MoveNext()
				iAll += 1
			End While
			
			Selected_Elements = myFUNCTION_GetResource("2014_CountAll")
			Selected_Elements_comment = myFUNCTION_GetResource("2012_IncludeProject")
			
			Selection_Label = Selected_Elements & vbCrLf _
			& "(" & Selected_Elements_comment.Replace("{0}", iAll.ToString) & ")"
			
			CountIterator.Reset()
			While CountIterator.MoveNext()

				iCurrent += 1
				
				thisElement = CountIterator.Current
				
				myFUNCTION_DoCheck(Document, thisElement, iCurrent, iAll, AreaSummaries, DictElements)
				
			End While
				
		End if

		' ***** GET UNIT SYSTEM *****
		Dim NameLength As String = "--"
		Dim NameArea As String = "--"
		Dim FactorLength As Double
		Dim FactorArea As Double
		' NameArea, not NameLength, is what the form shows as the unit text.
		myFUNCTION_DisplayUnit_IM(Document, FactorLength, FactorArea, NameLength, NameArea)
		
		Dim as_index As Integer
		For as_index = 1 to 4
			' Each total is multiplied by the area factor and formatted with N2, giving two
			' decimals and the current culture's group separators, so 1234.5 with a factor of 1
			' becomes 1,234.50 under an English culture.
			Output_SumAreas(as_index) = (AreaSummaries(as_index) * FactorArea).ToString("N2")
		Next
			
		' ***** OPEN INFO *****
		Dim appform As CountElements_FORM = New CountElements_FORM()
		' ShowDialog blocks until the form closes, so Succeeded is returned only after the user
		' dismisses it.
		With appform
			.SetFormValue(Selection_Label, Output_SumAreas, NameArea, DictElements)
			.ShowDialog()
		End With

		Return Result.Succeeded
		
ErrorHandler:
		Select Case Err.Number
			' Error 91 is the VB error for an object variable that is not set; thisElement is the
			' element being processed, or Nothing before the first one.
			Case 91
				ErrorAnswer = MsgBox("Unable to count element. Please report this error." & vbCrLf & vbCrLf & "Element ID: " _
				& If(thisElement Is Nothing, "", CStr(thisElement.Id.IntegerValue)) & vbCrLf & "Error:      " & Err.Number & " - " & Err.Description _
				& vbCrLf & vbCrLf & "Continue?", MsgBoxStyle.OkCancel)
				' Resume Next continues after the statement in Execute that failed, so a failing
				' myFUNCTION_DoCheck call is abandoned and the loop goes on, keeping any totals it
				' had already added; Cancel falls through to Failed.
				If ErrorAnswer = MsgBoxResult.Ok Then
					Resume Next
				End If
			Case Else
				MsgBox("Unable to count elements. Please report this error." & vbCrLf & vbCrLf & "Error: " _
				& Err.Number & " - " & Err.Description, MsgBoxStyle.OkOnly)
		End Select
		
		Return Result.Failed
		
	End Function

	''' <summary>
	''' Returns the element's category or element name, while the totals and the dictionary are
	''' changed in place through the ByRef arguments.
	''' </summary>
	Private Function myFUNCTION_DoCheck(ByVal RevitDocument As Document, _
	                                      ByVal my_Element As Element, ByVal i As Integer, ByVal i_all As Integer, _
	                                      ByRef my_AreaSummaries As System.Array, _
	                                      ByRef my_DictElements As Dictionary (Of String, Integer)) As String
		
		
		Dim myLogError As Boolean = False
		Dim myString_ErrorLog As String = 0
		
		' Get ComponentName
		Dim myName As string = ""
		' An element with neither area parameter keeps this starting value of 1, which reaches a
		' total only if its category is one of the four matched below.
		Dim roomArea As Double = 1
		Dim WallArea As Double = 0
		Dim RoomsArea As Double = 0
		Dim FloorArea As Double = 0
		Dim roofArea As Double = 0
		
		' IF ELEMENT HAS A CATEGORY
		If Not my_Element.Category Is Nothing Then
			myName = my_Element.Category.Name
			
			If Not my_Element.Parameter(BuiltInParameter.HOST_AREA_COMPUTED) Is Nothing Then
				Dim parameterRoomArea As Parameter = my_Element.Parameter(BuiltInParameter.HOST_AREA_COMPUTED)
				roomArea = parameterRoomArea.AsDouble
			End If
			' Checked after HOST_AREA_COMPUTED, so ROOM_AREA wins when an element has both;
			' AsDouble gives Revit's internal units, which Execute later scales.
			If Not my_Element.Parameter(BuiltInParameter.ROOM_AREA) Is Nothing Then
				Dim parameterRoomArea As Parameter = my_Element.Parameter(BuiltInParameter.ROOM_AREA)
				roomArea = parameterRoomArea.AsDouble
			End If
			
			' ***** GET CATEGORY IDS *****
			Dim catWalls As Category = RevitDocument.Settings.Categories(BuiltInCategory.OST_Walls)
			Dim catWallsName As string = catWalls.Name
			Dim catRooms As Category = RevitDocument.Settings.Categories(BuiltInCategory.OST_Rooms)
			Dim catRoomsName As string = catRooms.Name
			Dim catFloors As Category = RevitDocument.Settings.Categories(BuiltInCategory.OST_Floors)
			Dim catFloorsName As string = catFloors.Name
			Dim catRoofs As Category = RevitDocument.Settings.Categories(BuiltInCategory.OST_Roofs)
			Dim catRoofsName As string = catRoofs.Name
			
			' At most one of the four areas becomes non-zero, so a wall with a computed area of 25
			' adds 25 to slot 1 and 0 to the others; other categories add no area but are still
			' counted.
			Select Case myName
				Case catWallsName
					WallArea = roomArea
				Case catRoomsName
					RoomsArea = roomArea
				Case catFloorsName
					FloorArea = roomArea
				Case catRoofsName
					roofArea = roomArea
				Case Else
			End Select
			
		' IF ELEMENT HAS NO CATEGORY
		Else
			myName = my_Element.Name
		End If
				
		' CHANGE CONTENT OF LOG FILE AT THE END OF EXECUTE
		myString_ErrorLog = myName
		
		' ***** COLLECT COUNT AND AREA *****
		my_AreaSummaries(1) += WallArea
		my_AreaSummaries(2) += RoomsArea
		my_AreaSummaries(3) += FloorArea
		my_AreaSummaries(4) += roofArea
				
		' ***** ADD TYPE TO LIST *****
		If my_DictElements.ContainsKey(myName) then
			' The first element under a name creates the entry with 1, and later ones increment
			' it.
			my_DictElements(myName) += 1
		Else
			my_DictElements.Add(myName, 1)
		End If
				
		' ***** RETURN LOG INFO *****
		Return myString_ErrorLog
		
	End Function
	
End Class

End Namespace
