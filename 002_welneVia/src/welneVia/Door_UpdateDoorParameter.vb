' Fills room-related parameters on doors and windows from the rooms on either side of them, for
' the current selection or, after confirmation, for every non-type element in the document.
' Execute reads two parameter tables from the settings, asks the user to confirm, then passes each
' element to myFUNCTION_DoUpdate and reads its integer code: 0 means skipped, 1 updated, 97 room
' mismatch, 98 old shared parameter, 99 missing shared parameter. Codes 98 and 99 stop the whole
' run at once through labels. myFUNCTION_DoUpdate sets the from/to direction, writes the fixed
' parameters, swaps type-derived strings for reversed instances and then appends room values into
' door parameters as table 1 describes.
Imports System
Imports System.Collections
Imports System.Collections.Generic

Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Analysis
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection

Namespace welneVia
	''' <summary>
	''' Automatic transaction mode means Revit opens the transaction around Execute, so the
	''' parameter Set calls and FlipFromToRoom need no transaction of their own. Returning Failed
	''' makes Revit discard the changes.
	''' </summary>
	<Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Automatic) _
	, Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Automatic) _
	, Autodesk.Revit.Attributes.Journaling(Autodesk.Revit.Attributes.JournalingMode.UsingCommandData)> _
	Public Class Door_UpdateDoorParameter : Implements Autodesk.Revit.UI.IExternalCommand
		Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute
			' Any runtime error below jumps to ErrorHandler, which reports it together with the id
			' of the element being processed.
			On Error GoTo ErrorHandler

			'------------------------
			'GET CONFIG FROM XML FILE
			'------------------------
			Dim updateParameter_1_Names As Array = xml_Settings.xmlRead_Parameter(False, 1)
			' Both tables are two-dimensional arrays: the first index selects the column and the
			' second selects the row, as the loops in myFUNCTION_DoUpdate read them.
			Dim updateParameter_2_Names As Array = xml_Settings.xmlRead_Parameter(False, 2)

			' UBound over dimension 2 gives the highest row index. Rows are read from index 1, so
			' a value of 0 means the table has no usable rows.
			Dim updateParameter_1_Anzahl As Integer = UBound(updateParameter_1_Names, 2)
			Dim updateParameter_2_Anzahl As Integer = UBound(updateParameter_2_Names, 2)

			Dim updateParameter_1_Found As Boolean = False
			Dim updateParameter_2_Found As Boolean = False
			' A table counts as present only when it has at least one row at index 1 or above.
			If updateParameter_1_Anzahl > 0 Then updateParameter_1_Found = True
			If updateParameter_2_Anzahl > 0 Then updateParameter_2_Found = True
			'------------------------

			Dim myApp As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
			Dim myDoc As Autodesk.Revit.DB.Document = commandData.Application.ActiveUIDocument.Document
			Dim mySelection As ElementSet = commandData.Application.ActiveUIDocument.Selection.Elements
			Dim myElement As Element

			' The command does anything only when CheckKey returns 99 or more. Otherwise it
			' returns Succeeded without changing anything.
			If aaa_Modules.CheckKey(myApp) >= 99 Then
				Dim myResult As Integer = 0
				Dim Anzahl_Auswahl As Integer = 0
				Dim i As Integer = 0
				Dim i_success As Integer = 0
				Dim Text_1 As String = ""
				Dim Text_2 As String = ""
				Dim Text_3 As String = ""
				Dim myIterator As IEnumerator

				Dim errorTextVisible As Boolean = False
				Dim errorNumber As Integer = 0
				Dim errorList As String = ""

				' A non-empty selection limits the run to the selected elements. With no
				' selection, every element instance in the document is processed.
				If mySelection.Size > 0 Then
					'Get number of selected elements
					Anzahl_Auswahl = mySelection.Size

					Text_1 = aaa_Modules.myFUNCTION_GetResource("2015_UpdatedoorSelected")
					Text_2 = aaa_Modules.myFUNCTION_GetResource("2011_IncludeSelection")
					' The "{0}" placeholder in the resource text receives the count. For example,
					' with 5 elements selected the second line reads the resource text with 5 in
					' place of {0}, inside parentheses.
					Text_3 = Text_1 & vbNewLine & "(" & Text_2.Replace("{0}", Anzahl_Auswahl.ToString) & ")"

					'Ask user
					If MsgBox(Text_3, vbOKCancel) = MsgBoxResult.Cancel Then
						' Cancelling returns Succeeded, so no error is shown and nothing has been
						' changed.
						Return Autodesk.Revit.UI.Result.Succeeded
					End If

					'Selected elements
					myIterator = mySelection.ForwardIterator()
				Else
					'Project
					Dim myDoors As FilteredElementCollector
					Dim myDoorsFilter As Autodesk.Revit.DB.ElementIsElementTypeFilter

					' Passing True inverts the filter, so the collector yields element instances
					' rather than types. Doors and windows are picked out later, in
					' myFUNCTION_DoUpdate, so the count shown to the user includes elements of
					' every category.
					myDoorsFilter = New ElementIsElementTypeFilter(True)
					myDoors = New FilteredElementCollector(myDoc)
					myDoors.WherePasses(myDoorsFilter)

					myIterator = myDoors.GetElementIterator

					'Get number of elements
					myIterator.Reset()
					' The count comes from walking the whole iterator. This pass is why the
					' iterator has to be reset before the update loop.
					While (myIterator.MoveNext())
						Anzahl_Auswahl = Anzahl_Auswahl + 1
					End While

					Text_1 = aaa_Modules.myFUNCTION_GetResource("2016_UpdatedoorAll")
					Text_2 = aaa_Modules.myFUNCTION_GetResource("2012_IncludeProject")
					Text_3 = Text_1 & vbNewLine & "(" & Text_2.Replace("{0}", Anzahl_Auswahl.ToString) & ")"

					'Ask user
					If MsgBox(Text_3, vbOKCancel) = MsgBoxResult.Cancel Then
						Return Autodesk.Revit.UI.Result.Succeeded
					End If
				End If

				'Evaluate all elements
				myIterator.Reset()
				' i is the 1-based position of the current element in the run.
				While myIterator.MoveNext()
					i += 1

					' The key is checked again at every tenth element (i = 10, 20, …). An early
					' Succeeded keeps the updates already made.
					If i Mod 10 = 0 Then
						If aaa_Modules.CheckKey(myApp) < 99 Then
							Return Autodesk.Revit.UI.Result.Succeeded
						End If
					End If

					myElement = myIterator.Current
					' Code 0, returned for element types and for elements that are neither doors
					' nor windows, matches no case below, so those elements count neither as
					' successes nor as errors.
					myResult = myFUNCTION_DoUpdate(commandData, myElement, _
															i, Anzahl_Auswahl, _
															updateParameter_1_Found, updateParameter_1_Names, _
															updateParameter_2_Found, updateParameter_2_Names)

					Select Case myResult
						Case 1 'SUCCESS
							i_success += 1

						' Mismatched elements are collected and the run continues. Their ids build
						' a list separated by ", ".
						Case 97 'ERROR - FALSE ROOM
							errorTextVisible = True
							errorNumber += 1
							errorList = errorList & CStr(myElement.Id.IntegerValue) & ", "

						' Codes 98 and 99 end the whole run at the first element that returns
						' them, and Execute returns Failed.
						Case 98 'ERROR - OLD PARAMETER
							GoTo ErrorOldSharedParameters

						Case 99 'ERROR - NA PARAMETER
							GoTo ErrorNASharedParameters

					End Select
				End While

				' Any mismatch returns Failed after the list is shown, even when other elements
				' were updated successfully.
				If errorTextVisible Then
					Dim errorText_1 As String = "Unable to update following DEFECT doors! "
					' For example, 2 mismatches and 8 successes give "(2 of 10)". Skipped elements
					' are not part of the total.
					Dim errorText_2 As String = "(" & CStr(errorNumber) & " of " & CStr(errorNumber + i_success) & ")"
					Dim errorText_3 As String = vbNewLine & vbNewLine & errorList
					Dim errorText As String = errorText_1 & errorText_2 & errorText_3

					MsgBox(errorText, MsgBoxStyle.Critical)
					Return Autodesk.Revit.UI.Result.Failed
				Else
					' A total of 0 means no element returned code 1, either because none were
					' doors or windows or because none were reached.
					Select Case i_success
						Case 0
							MsgBox("NO doors or windows were found!")
						Case Else
							MsgBox("welneVia properties are fixed for " & i_success & " doors and windows!", MsgBoxStyle.Information)
					End Select
				End If
			Else
				Return Autodesk.Revit.UI.Result.Succeeded
			End If

			Return Autodesk.Revit.UI.Result.Succeeded

' These labels are reached only by GoTo from the loop. The Return just above keeps normal
' execution from falling into them.
ErrorOldSharedParameters:
			MsgBox("You are using old shared parameters!" & vbNewLine & vbNewLine _
						& "For updating please complete following steps:" & vbNewLine _
						& "1. Delete the shared parameters: [RT_RoomA_Number] and [RT_RoomB_Number]." & vbNewLine _
						& "2. Recreate shared parameters with welneVia." & vbNewLine _
						& "    Use: welneVia / Create shared parameter" & vbNewLine _
						& "3. Delete and recreate these parameters in schedules and tags, if you have ever used.", MsgBoxStyle.Critical)
			Return Autodesk.Revit.UI.Result.Failed

ErrorNASharedParameters:
			MsgBox("Shared parameters are missing!" & vbNewLine & vbNewLine _
									 & "Firstly please create them with welneVia!" & vbNewLine _
									 & "Use: welneVia / Create shared parameter", MsgBoxStyle.Critical)
			Return Autodesk.Revit.UI.Result.Failed

ErrorHandler:
			' Errors with this particular number are not reported, but the command still returns
			' Failed.
			If Err.Number <> 19771977 Then
				MsgBox("Unable to update door parameters. Please report this error." & vbNewLine & vbNewLine _
					   & "Error: " & Err.Number & " - " & Err.Description & vbNewLine _
					   & "Id: " & myElement.Id.IntegerValue, MsgBoxStyle.Critical)
			End If

			Return Autodesk.Revit.UI.Result.Failed
		End Function

		''' <summary>
		''' Returns 0 when the element is skipped, 1 when it is updated, 97 when the element reports
		''' rooms on both sides but no room of its own, 98 when the room-A number parameter is
		''' stored as an integer, and 99 when any of the seven fixed parameters is absent. The steps
		''' run in order: category check, flip detection, room resolution, name trimming, the
		''' parameter pass, the presence check, and finally the table 1 appends.
		''' </summary>
		Private Function myFUNCTION_DoUpdate(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByVal my_Element As Element, _
												ByVal i As Integer, ByVal i_all As Integer, _
												ByVal xml_1_ParametersFound As Boolean, ByVal xml_1_Parameters As Array, _
												ByVal xml_2_ParametersFound As Boolean, ByVal xml_2_Parameters As Array) As Integer
			Dim myResult As Integer = 0
			Dim meetCondition_Reversed As Boolean = False

			Dim meetCondition_RoomA As Boolean = False
			Dim roomMissing As Boolean = False
			Dim meetCondition_FalseRoom As Boolean = False

			Dim myApp As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
			Dim myDoc As Autodesk.Revit.DB.Document = commandData.Application.ActiveUIDocument.Document

			'** Built-in categories
			'*
			Dim myCat_Doors As Category = myDoc.Settings.Categories.Item(BuiltInCategory.OST_Doors) 'OST_Doors
			Dim myCat_Windows As Category = myDoc.Settings.Categories.Item(BuiltInCategory.OST_Windows) 'OST_Windows
			'*
			'**

			'Check element category
			'**********************
			If (TypeOf my_Element Is ElementType) Then Exit Function
			' Elements without a category are skipped with code 0. So are element types, checked
			' just above.
			If my_Element.Category Is Nothing Then Exit Function
			' Only doors and windows continue. Everything else returns 0.
			If Not (my_Element.Category.Id.Equals(myCat_Doors.Id) _
			Or my_Element.Category.Id.Equals(myCat_Windows.Id)) _
			Then Exit Function

			' From this point the default result is success, unless a later step overrides it.
			myResult = 1

			'Get Room information - User interface - Doors
			'**********************================
			Dim myFamilyInstance As FamilyInstance = my_Element
			Dim myReversed As Boolean = False

			' The instance counts as reversed when exactly one of hand-flip and facing-flip is
			' set. With both set it does not count as reversed.
			If myFamilyInstance.HandFlipped Xor myFamilyInstance.FacingFlipped Then myReversed = True

			' "-----" is the text written for a side that has no room.
			Dim my_roomA_Sym As String = "-----"
			Dim my_roomB_Sym As String = "-----"

			Dim roomA As Boolean = False
			Dim myRoom As Element = my_Element
			' A side that has no room gets an id of 0 in its id parameter.
			Dim myRoomId As ElementId = New ElementId(0)
			Dim myRoomNumberA As String = my_roomA_Sym
			Dim myRoomNameA As String = my_roomB_Sym

			Dim roomB As Boolean = False
			Dim myRoom2 As Element = my_Element
			Dim myRoomId2 As ElementId = New ElementId(0)
			Dim myRoomNumberB As String = my_roomA_Sym
			Dim myRoomNameB As String = my_roomB_Sym

			Dim room As Boolean = False

			' For a demolished element the rooms are not queried. Both sides get "<Door
			' demolished>" and are treated as having no room.
			If Not IsNothing(my_Element.PhaseDemolished) Then
				roomA = False
				roomB = False
				myRoomNumberA = "<Door demolished>"
				myRoomNumberB = "<Door demolished>"
				myRoomNameA = "<Door demolished>"
				myRoomNameB = "<Door demolished>"
			Else
				If Not IsNothing(myFamilyInstance.FromRoom) Then roomA = True
				If Not IsNothing(myFamilyInstance.ToRoom) Then roomB = True
				If Not IsNothing(myFamilyInstance.Room) Then room = True
			End If

			' When rooms exist on both sides, the instance is flipped if needed so that ToRoom is
			' the room the instance itself reports. If it reports no room at all, the result is 97
			' and the texts become "<Door corrupted>".
			If (roomA And roomB) = True Then
				If room = True Then
					' The rooms are compared by integer id. FlipFromToRoom swaps the two sides, so
					' the reads that follow see the corrected direction.
					If myFamilyInstance.Room.Id.IntegerValue <> myFamilyInstance.ToRoom.Id.IntegerValue Then
						myFamilyInstance.FlipFromToRoom()
					End If

					myRoom = myFamilyInstance.FromRoom
					myRoomId = myFamilyInstance.FromRoom.Id
					myRoomNumberA = myFamilyInstance.FromRoom.Number
					myRoomNameA = myFamilyInstance.FromRoom.Name

					myRoom2 = myFamilyInstance.ToRoom
					myRoomId2 = myFamilyInstance.ToRoom.Id
					myRoomNumberB = myFamilyInstance.ToRoom.Number
					myRoomNameB = myFamilyInstance.ToRoom.Name
				Else
					roomA = False
					roomB = False
					myRoomNumberA = "<Door corrupted>"
					myRoomNumberB = "<Door corrupted>"
					myRoomNameA = "<Door corrupted>"
					myRoomNameB = "<Door corrupted>"
					myResult = 97
				End If
			ElseIf (roomA Or roomB) = True Then
				If roomA = True Then
					If room = True Then
						myFamilyInstance.FlipFromToRoom()
					End If
				End If

				If roomB = True Then
					If room = False Then myFamilyInstance.FlipFromToRoom()
				End If

				roomA = False
				roomB = False

				If Not IsNothing(myFamilyInstance.FromRoom) Then
					myRoom = myFamilyInstance.FromRoom
					myRoomId = myFamilyInstance.FromRoom.Id
					myRoomNumberA = myFamilyInstance.FromRoom.Number
					myRoomNameA = myFamilyInstance.FromRoom.Name
					roomA = True
				End If

				If Not IsNothing(myFamilyInstance.ToRoom) Then
					myRoom2 = myFamilyInstance.ToRoom
					myRoomId2 = myFamilyInstance.ToRoom.Id
					myRoomNumberB = myFamilyInstance.ToRoom.Number
					myRoomNameB = myFamilyInstance.ToRoom.Name
					roomB = True
				End If
			End If

			'Remove room number from Room Name
			'*********************************
			Dim roomNumber As String = ""
			Dim roomName As String = ""
			Dim roomName_StringCompareCheck As String = ""

			If roomA = True Then
				roomNumber = myRoomNumberA.ToString
				' For example, name "Office 101" with number "101": the left 7 characters give
				' "Office " (the trailing space is kept), and the right 3 characters equal the
				' number, so the shortened name is used. A name shorter than its number makes the
				' length negative, so Left raises an error, which Execute's handler reports.
				roomName = Left(myRoomNameA, Len(myRoomNameA) - Len(roomNumber))				'Trim Room Name
				roomName_StringCompareCheck = Right(myRoomNameA, Len(roomNumber))					'Check, if deleted info was the room Number

				If roomNumber = roomName_StringCompareCheck Then
					myRoomNameA = roomName
				End If
			End If
			If roomB = True Then
				roomNumber = myRoomNumberB.ToString
				roomName = Left(myRoomNameB, Len(myRoomNameB) - Len(roomNumber))				'Trim Room Name
				roomName_StringCompareCheck = Right(myRoomNameB, Len(roomNumber))					'Check, if deleted info was the room Number

				If roomNumber = roomName_StringCompareCheck Then
					myRoomNameB = roomName
				End If
			End If
			'*********************************

			If roomA = False Or roomB = False Then roomMissing = False

			'Update room parameters
			'**********************
			Dim found_Reversed As Boolean = False
			Dim found_RoomA_Id As Boolean = False
			Dim found_RoomA_Number As Boolean = False
			Dim found_RoomA_Name As Boolean = False
			Dim found_RoomB_Id As Boolean = False
			Dim found_RoomB_Number As Boolean = False
			Dim found_RoomB_Name As Boolean = False

			' A single pass over the element's parameters matches each one against the seven fixed
			' names and against table 2. The found flags record which fixed names were seen.
			For Each myParameter As Parameter In my_Element.Parameters
				If myParameter.Definition.Name.Equals(my_Parameter101Name) Then
					Dim setReversed As Boolean = False
					Dim setNotReversed As Boolean = False
					found_Reversed = True
					' The reversed state is stored as 1 or 0.
					If myReversed Then
						setReversed = myParameter.Set(1)
					Else
						setNotReversed = myParameter.Set(0)
					End If
				End If

				If myParameter.Definition.Name.Equals(my_Parameter102Name) Then
					found_RoomA_Id = True
					myParameter.Set(myRoomId.IntegerValue)
				End If

				If myParameter.Definition.Name.Equals(my_Parameter103Name) Then
					found_RoomA_Number = True
					myParameter.Set(myRoomNumberA)
					' The storage type is checked after the value is written. An integer-stored
					' number parameter gives 98 and leaves the function at once, skipping the
					' remaining parameters.
					If myParameter.StorageType = StorageType.Integer Then
						myResult = 98
						GoTo ExitFunction
					End If
				End If

				If myParameter.Definition.Name.Equals(my_Parameter104Name) Then
					found_RoomA_Name = True
					myParameter.Set(myRoomNameA)
				End If

				If myParameter.Definition.Name.Equals(my_Parameter105Name) Then
					found_RoomB_Id = True
					myParameter.Set(myRoomId2.IntegerValue)
				End If

				If myParameter.Definition.Name.Equals(my_Parameter106Name) Then
					found_RoomB_Number = True
					myParameter.Set(myRoomNumberB)
				End If

				If myParameter.Definition.Name.Equals(my_Parameter107Name) Then
					found_RoomB_Name = True
					myParameter.Set(myRoomNameB)
				End If

				'*****
				'UPDATE REVERSED USER INTERFACE
				'*****
				If xml_2_ParametersFound = True Then
					Dim updateParameter_2_AnzahlNames As Integer = UBound(xml_2_Parameters, 2)

					Dim param_nameEN As String = "---xxx---"
					Dim param_nameDE As String = "---xxx---"
					Dim param_revitName As String = "---xxx---"

					' Every row of the second setting is applied in turn, each with its own type values.
					For q As Integer = 1 To updateParameter_2_AnzahlNames
						Dim paramEN_value As String = "---xxx---"
						Dim paramDE_value As String = "---xxx---"
						Dim paramEN_found As Boolean = False
						Dim paramDE_found As Boolean = False

						param_nameEN = xml_2_Parameters(1, q)
						param_nameDE = xml_2_Parameters(2, q)
						param_revitName = xml_2_Parameters(3, q)

						'Source: Get parameter value from Element Type
						If myParameter.Definition.Name.Equals(param_revitName) And (myParameter.StorageType = StorageType.String) Then 'String
							' ObjectType returns the element's type, and the source values are
							' read from that type.
							Dim doorFamilyType As Autodesk.Revit.DB.ElementType = my_Element.ObjectType

							If Not doorFamilyType Is Nothing Then
								Dim doorFamilyParameters As ParameterSet = doorFamilyType.Parameters

								If Not my_Element.Document Is Nothing Or Not doorFamilyParameters Is Nothing Or Not doorFamilyParameters.IsEmpty Then
									For Each pFTParam As Parameter In doorFamilyParameters
										'Lese Namen aus Parameter 
										Dim pFTParamName As String = pFTParam.Definition.Name
										Dim pFTParamType As StorageType = pFTParam.StorageType

										If pFTParamType = StorageType.String Then 'String
											If pFTParamName = param_nameEN Then
												paramEN_value = pFTParam.AsString
												paramEN_found = True
											End If
											If pFTParamName = param_nameDE Then
												paramDE_value = pFTParam.AsString
												paramDE_found = True
											End If
										End If
									Next
								End If
							End If

							' Both source values must exist on the type. Otherwise the parameter
							' keeps its current value.
							If paramEN_found = True And paramDE_found = True Then
								If myReversed = True Then
									myParameter.Set(paramDE_value)
								Else
									myParameter.Set(paramEN_value)
								End If
							End If
						End If
					Next
				End If
			Next

			'Parameters found? OR: Collect error information
			'***********************************************
			If found_Reversed = False Or found_RoomA_Id = False _
			Or found_RoomA_Number = False Or found_RoomA_Name = False _
			Or found_RoomB_Id = False Or found_RoomB_Number = False _
			Or found_RoomB_Name = False _
			Then
				' If any fixed parameter is absent the function returns 99 before applying table
				' 1. Values already written in the pass above stay set.
				Return 99
			End If

			'Get Parameters
			'**************
			If xml_1_ParametersFound = True Then
				Dim updateParameter_1_Names As Array = xml_1_Parameters
				Dim updateParameter_1_AnzahlNames As Integer = UBound(xml_1_Parameters, 2)
				' This array records which target parameters have already been emptied in this
				' call, so each target is cleared only once, before its first append. The array
				' starts with one empty slot. Each new name goes into the last slot and the array
				' then grows by one.
				Dim updateParameter_1_Collect(0) As String

				'Complete all parameter settings
				For p As Integer = 1 To updateParameter_1_AnzahlNames
					' Columns: 1 names the room parameter, 2 the door target, 3 the side ("0" for
					' From, "1" for To), 4 the divider placed before the value, and 5 the text
					' placed after it.
					Dim i_currentName As String = updateParameter_1_Names(1, p)
					Dim i_currentTarget As String = updateParameter_1_Names(2, p)
					Dim i_currentFromTo As String = updateParameter_1_Names(3, p)
					Dim i_currentDivider As String = updateParameter_1_Names(4, p)
					Dim i_currentQuotes As String = updateParameter_1_Names(5, p)

					Dim myCurrentRoom As Element
					Dim myCurrentRoomId As ElementId


					' Any side code other than "0" or "1" shows a message and stops table 1
					' processing for this element. The message then appears again for each door or
					' window that follows.
					Select Case i_currentFromTo
						Case "0"
							' A rule whose side has no room is skipped; the next rules still apply.
							If roomA = False Then Continue For

							myCurrentRoom = myRoom
							myCurrentRoomId = myRoomId
						Case "1"
							If roomB = False Then Continue For

							myCurrentRoom = myRoom2
							myCurrentRoomId = myRoomId2
						Case Else
							MsgBox("[welneVia_Settings.xml] file, [UpdateParameter_Door] section includes invalid [FromTo] parameter.")
							Exit For
					End Select

					Dim myParameterSet As ParameterSet = myCurrentRoom.Parameters
					Dim myParameter As Parameter
					Dim myParameterName As String

					'Check, if parameter needs to be updated and get current value in this room - door element
					'*************************************************************************************
					For Each myParameter In myParameterSet
						myParameterName = myParameter.Definition.Name

						If myParameterName = i_currentName Then
							Dim doorParameterInfo As String = ""

							' The room value becomes text according to its storage type: for an
							' element id, the referenced element's name (empty if none is found);
							' a double in its internal units through CStr; otherwise the string or
							' integer, or for None the value string.
							Select Case myParameter.StorageType
								Case StorageType.ElementId	'ElementID
									Dim myRefElement As Element = myDoc.Element(myParameter.AsElementId)
									If Not myRefElement Is Nothing Then
										doorParameterInfo = myRefElement.Name
									End If

								Case StorageType.String	'String 
									doorParameterInfo = myParameter.AsString

								Case StorageType.Double	'Double 
									doorParameterInfo = CStr(myParameter.AsDouble)

								Case StorageType.Integer	'Integer 
									doorParameterInfo = CStr(myParameter.AsInteger)

								Case StorageType.None	'None 
									doorParameterInfo = myParameter.AsValueString
							End Select


							For Each myParameter_2 As Parameter In my_Element.Parameters
								Dim myTargetParameterName As String = myParameter_2.Definition.Name
								Dim myTargetParameterStorageType As StorageType = myParameter_2.StorageType


								' Only string-stored targets receive text. Other storage types are
								' ignored.
								If myTargetParameterName = i_currentTarget Then
									If myTargetParameterStorageType = StorageType.String Then
										'*****
										'ADD PARAMETER
										'*****
										If Array.IndexOf(updateParameter_1_Collect, myTargetParameterName) < 0 Then 'NOT FOUND - ADD PARAM
											Dim x As Integer = UBound(updateParameter_1_Collect, 1)
											ReDim Preserve updateParameter_1_Collect(x + 1)
											updateParameter_1_Collect(x) = myTargetParameterName
											myParameter_2.Set("") 'CLEAR CONTENT
										End If
										'*****
										'*****

										Dim appendString As String = myParameter_2.AsString
										' For example, a freshly cleared target with divider "; ",
										' value "101" and empty quotes becomes "; 101". A second
										' row writing to the same target appends to that result,
										' giving "; 101; Office".
										appendString = appendString & i_currentDivider & doorParameterInfo & i_currentQuotes

										myParameter_2.Set(appendString)
									End If
								End If
							Next
						End If
					Next
				Next
			End If


' Reached either by falling through or by the GoTo for code 98.
ExitFunction:
			Return myResult

		End Function
	End Class
End Namespace
