' Imports rooms or areas from the first usable worksheet of an Excel workbook into the active
' Revit document, writing cell values into parameters whose names match the column headers.
' Execute checks CheckKey, refuses to run while an Excel instance is already active, shows
' Excel_ImportRoom_FORM for phase, element kind and file, and copies the sheet into a 2D array
' before quitting Excel. Each data row is then matched to an existing element through an "ID"
' column or, for rooms, creates a new one. All changes go into one transaction, which CheckKey can
' end early after ten rows.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Namespace welneVia
<Transaction(TransactionMode.Manual), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.NoCommandData)> Public Class Excel_ImportRoom
	Implements IExternalCommand
	Public Function Execute(
	   ByVal commandData As ExternalCommandData,
	   ByRef message As String,
	   ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute

		' Any runtime error jumps to ErrorExit, which returns Failed; only the GetObject probe
		' below runs under Resume Next.
		On Error GoTo ErrorExit

		Dim mApplication As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
		Dim mDocument As Document = commandData.Application.ActiveUIDocument.Document
		' A CheckKey result below 99 skips everything and reaches Exit Function, returning
		' Result's default value with no message.
		If CheckKey(mApplication) >= 99 Then

			'___________________________________________________________________________________________________________________

			Dim myStorageType As Autodesk.Revit.DB.StorageType
			Dim myParameter As Parameter

			' Collect existing Elements
			Dim myFilter As ElementIsElementTypeFilter = New ElementIsElementTypeFilter(True)
			Dim myElementCollector As FilteredElementCollector = New FilteredElementCollector(mDocument)
			myElementCollector.WherePasses(myFilter)
			' The enumerator is created here but first walked at the Reset call further down,
			' after the sheet has been read.
			Dim myElementEnumerator As System.Collections.IEnumerator = myElementCollector.GetElementIterator
			Dim myElement As Element = Nothing

			'___________________________________________________________________________________________________________________

			' Check for a running Excel
			Dim myExcel As Object
			On Error Resume Next
			' GetObject only attaches to an Excel instance that is already running, so Err.Number
			' = 0 means one exists and the command falls through to the still-running message.
			myExcel = GetObject(Class:="Excel.Application")
			If Err.Number = 0 Then
				Err.Clear()
			Else
				' Error trapping goes back to ErrorExit once the probe is done.
				On Error GoTo ErrorExit

				' Phases
				Dim myPhaseSize As Integer = mDocument.Phases.Size
				If myPhaseSize >= 1 Then
					Dim myPhase As Phase = Nothing
					Dim myNewPhase As Phase = Nothing

					'_______________________________________________________________

					' Fill Dialog
					Dim myCount As Integer = -1
					Dim myStringArray() As String
					' The array is sized to the phase count, so the loop below fills every slot in
					' the document's phase order.
					ReDim myStringArray(myPhaseSize - 1)
					For Each myPhase In mDocument.Phases
						myCount += 1
						myStringArray(myCount) = myPhase.Name
					Next
					' The order fixes SelectedIndex: 0 means rooms and 1 means areas, which both
					' Select Case blocks below rely on.
					Dim myOptions() As String = New String() {"Rooms", "Areas"}

					'_______________________________________________________________

					' Show Dialog
					Dim myDialog As New Excel_ImportRoom_FORM
					With myDialog
						.SetFormValue(myStringArray, myOptions)
						.ShowDialog()
					End With
					If myDialog.DialogResult <> System.Windows.Forms.DialogResult.OK Then
						' Closing or cancelling the dialog exits with Result's default value and
						' no message.
						Exit Function
					End If

					' Phases
					Dim myComboboxText As String = CStr(myDialog.ComboBox_Phases.SelectedItem)
					Dim myPhaseExistsBoolean As Boolean = False
					' The selected phase is found by exact name comparison with the combo box
					' text.
					For Each myNewPhase In mDocument.Phases
						If myNewPhase.Name = myComboboxText Then
							Exit For
						End If
					Next
					If Not IsNothing(myNewPhase) Then
					Else
						MsgBox("No phases found or phase is not valid.", MsgBoxStyle.OkOnly,)
						Return Result.Failed
					End If

					' Options
					Dim myOption As Integer = myDialog.ComboBox_Types.SelectedIndex
					' 0 = Rooms
					' 1 = Areas

					' FileLocation
					Dim myFileLocation As String = myDialog.TextBox_ExcelLocation.Text

					'_______________________________________________________________

					' File Exists
					If Dir(myFileLocation) = "" Or myFileLocation = "" Then
						message = myFUNCTION_GetResource("2003_ExcelFileDoesNotExist")
						Return Result.Failed
					End If

					'_______________________________________________________________

					' Open Workbook
					Dim myExcelApplication As Object = CreateObject("Excel.Application")
					If Not myExcelApplication Is Nothing Then
						' The culture returned here is handed to myFUNCTION_XlsCultureInfo_Restore
						' on both exit paths that quit Excel below.
						Dim myCultureInfo As System.Globalization.CultureInfo = myFUNCTION_XlsCultureInfo_Set()
						' A new hidden Excel instance opens the workbook, separate from the
						' running instance the earlier probe rejected.
						myExcelApplication.Visible = False : Dim myWorkbook As Object = myExcelApplication.Workbooks.Open(myFileLocation)
						Dim myWorksheet As Object = myExcelApplication.Sheets(1)
						If Not myWorksheet Is Nothing Then

							'_______________________________________________________________

							' Options
							Dim myRoom As Boolean = False
							Dim myExcelRoom As String = "Rooms"
							Dim myExcelArea As String = "xxx"
							' Both cases overwrite the defaults: the chosen kind names the sheet
							' to find, and the other kind names a sheet that must not be used.
							Select Case myOption
								Case 0 ' Rooms
									myExcelRoom = "Rooms"
									myExcelArea = "Areas"
								Case 1 ' Areas
									myExcelRoom = "Areas"
									myExcelArea = "Rooms"
							End Select

							'_______________________________________________________________

							For Each myWorksheet In myWorkbook.Worksheets
								If myWorksheet.Name = myExcelRoom Then
									myRoom = True
									Exit For
								End If
							Next

							'_______________________________________________________________

							If myRoom = False Then
								' With no sheet named after the chosen kind, the first sheet is
								' used unless it is named "Doors" or after the other kind, in
								' which case the import stops.
								If myWorkbook.Sheets(1).Name <> "Doors" And myWorkbook.Sheets(1).Name <> myExcelArea Then
									myWorksheet = myWorkbook.Sheets(1)
								Else
									message = "Room Worksheet doesn't exist in the Excel file."
									myExcelApplication.DisplayAlerts = False
									myFUNCTION_XlsCultureInfo_Restore(myCultureInfo)
									myExcelApplication.Quit()
									Return Result.Failed
								End If
							End If

							' Find End of Row
							Dim myExcelWorksheetName As String = myWorksheet.Name
							Dim i As Integer = 1
							' Row 1 holds headers; i stops at the first empty header cell, capped
							' at 256 columns.
							Do
								If myWorksheet.Cells(1, i).Value Is Nothing Then
									Exit Do
								Else
									i += 1
								End If
							Loop While (i <= 256)

							' Find End of Column
							Dim k As Integer = 1, j As Integer
							' k advances until a row whose cells in the header columns 1 to i-1
							' are all empty, capped at 65536 rows.
							Do
								Dim myRowBoolean As Boolean = False
								For j = 1 To i - 1
									If myWorksheet.Cells(k, j).Value Is Nothing Then
									Else
										myRowBoolean = True
										Exit For
									End If
								Next
								If myRowBoolean = False Then Exit Do
								k += 1
							Loop While (k <= 65536)
							' Both counters sit one past the data. For example, headers A to D
							' give i = 5 and an empty row 8 gives k = 8, so the range becomes
							' A1:D7.
							k -= 1
							i -= 1

							Dim myRangeComplete As Object
							myRangeComplete = myWorksheet.Range(myWorksheet.Cells(1, 1), myWorksheet.Cells(k, i))
							' Value2 returns a 1-based 2D array, so row 1 of the array is the
							' header row and later indexing uses the array bounds.
							Dim myRange As Object(,) = CType(myRangeComplete.Value2, Object(,))

							Dim myBoolean As Boolean = False
							For i = myRange.GetLowerBound(0) To myRange.GetUpperBound(0)
								For j = myRange.GetLowerBound(1) To myRange.GetUpperBound(1)
								Next j
							Next i

							' Options
							myExcelApplication.DisplayAlerts = False
							myFUNCTION_XlsCultureInfo_Restore(myCultureInfo)
							myExcelApplication.Quit()

							' Check Array Size
							If k < 2 Then
								MsgBox("Excel sheet <" & myExcelWorksheetName & "> doesn't include any rooms!", MsgBoxStyle.Critical,)
								Exit Function
							End If

							'__________________________________________________________________________________________________________________________________

							' DisplayUnitSystem
							Dim myDisplayUnitsToMetricsFactor As Double
							Dim myDisplayUnitsToSquareMetricsFactor As Double
							Dim myDisplayUnitsToMetricsSymbol As String = "--"
							Dim myDisplayUnitsToSquareMetricsSymbol As String = "--"
							' The two factors filled here are divided into double values further
							' down; each symbol keeps "--" unless this call sets it.
							myFUNCTION_DisplayUnit_IM(mDocument, myDisplayUnitsToMetricsFactor, myDisplayUnitsToSquareMetricsFactor, myDisplayUnitsToMetricsSymbol, myDisplayUnitsToSquareMetricsSymbol)

							'__________________________________________________________________________________________________________________________________

							' Find ID
							Dim myIDColumn As Integer = -1
							' The ID column is found only by the exact header "ID". If it is
							' missing, myIDColumn stays -1, so no row matches: rooms are all
							' created new and areas are all skipped.
							For j = myRange.GetLowerBound(1) To myRange.GetUpperBound(1)
								Dim myString As String = CStr(myRange(myRange.GetLowerBound(0), j))
								If myString = "ID" Then
									myIDColumn = j
									Exit For
								End If
							Next

							' Fill Sets
							Dim myRoomCollector As New ElementSet
							Dim myAreaCollector As New ElementSet
							Dim myCollector As New ElementSet
							' The enumerator was created before the dialog, so Reset rewinds it
							' before the set is built.
							myElementEnumerator.Reset()
							With myElementEnumerator
								Do While .MoveNext = True
									myElement = DirectCast(.Current, Element)
									If TypeOf myElement Is Architecture.Room Then
										myRoomCollector.Insert(myElement)
									End If
									If TypeOf myElement Is Area Then
										myAreaCollector.Insert(myElement)
									End If
								Loop
							End With
							' Only elements of the chosen kind are searched for matching IDs.
							Select Case myOption
								Case 0 ' Rooms
									myCollector = myRoomCollector
								Case 1 ' Areas
									myCollector = myAreaCollector
							End Select

							'__________________________________________________________________________________________________________________________________

							' Create And Change Elements
							Dim myTransaction As New Transaction(mDocument, "welneVia - Import rooms") : myTransaction.Start()
							Dim showReadOnlyNotice As Boolean = True
							Dim showNewAreaNotice As Boolean = True
							For i = myRange.GetLowerBound(0) + 1 To myRange.GetUpperBound(0)

								' Demo Version
								If i > myRange.GetLowerBound(0) + 1 + 9 Then
									Dim myReturnInteger As Integer = CheckKey(mApplication)
									If myReturnInteger < 999 Then
										MsgBox("In DEMO mode only 10 Rooms/Areas are imported!",,) : myTransaction.Commit()
										Exit Function
									End If
								End If

								'_______________________________________________________________

								myBoolean = False
								Dim myID As Integer = -1
								If myIDColumn > 0 Then
									' Value2 usually returns numbers as Double; CInt rounds to the
									' nearest integer, with halves going to the even neighbour,
									' before comparing with Id.IntegerValue.
									If TypeOf myRange(i, myIDColumn) Is Integer Or TypeOf myRange(i, myIDColumn) Is Double Then
										myID = CInt(myRange(i, myIDColumn))
										' On a match the loop leaves myElement pointing at that
										' element, which the parameter loop below then edits.
										For Each myElement In myCollector
											If myElement.Id.IntegerValue = myID Then
												myBoolean = True
												Exit For
											End If
										Next
									End If
								End If

								If myBoolean = False Then
									Select Case myOption
										Case 0 ' Rooms
											' A row with no matching ID creates a new room in the
											' selected phase.
											myElement = mDocument.Create.NewRoom(myNewPhase)
										Case 1 ' Areas
											If showNewAreaNotice = True Then
												MsgBox("New Area can not be created via API without geometry information." _
												 & vbNewLine & vbNewLine _
												 & "All new areas will be skipped without further warning!" _
												 , MsgBoxStyle.Information,)
											End If
											' The notice appears once per run; later rows without
											' a match are skipped silently.
											showNewAreaNotice = False
											Continue For
									End Select
								End If

								'_______________________________________________________________

								If Not myElement Is Nothing Then

									For j = myRange.GetLowerBound(1) To myRange.GetUpperBound(1)

										' Each column header is compared by exact name against
										' every parameter of the element.
										Dim myColumnHeader As String = CStr(myRange(myRange.GetLowerBound(0), j))

										'___________________________________________________________________________________________________

										myBoolean = False
										For Each myParameter In myElement.Parameters
											Dim myParameterName As String = myParameter.Definition.Name
											myStorageType = myParameter.StorageType
											If myParameterName = myColumnHeader Then

												' ReadOnly Check
												If myParameter.IsReadOnly = True Then
													If showReadOnlyNotice = True Then
														MsgBox("You try to overwrite a read only parameter: <" & myParameterName & ">" _
														 & vbNewLine & vbNewLine _
														 & "All read only parameters will be skipped without further warning!" _
														 , MsgBoxStyle.Information,)
													End If
													' The flag limits the read-only notice to the first
													' such parameter in the whole import.
													showReadOnlyNotice = False
												Else

													'______________________________________________________________________________________________

													Dim myParameterString As String = ""
													Dim MyParameterInteger As Integer = -1111111
													Dim myParameterDouble As Double = -2222222
													Dim myParameterlengthString As String = "xxx"

													' Has Value
													If Not IsNothing(myRange(i, j)) Then

														' Select myStorageType
														Select Case myStorageType

															Case StorageType.String
																' Any cell type is accepted for string parameters;
																' CStr converts numbers to text.
																myParameterString = CStr(myRange(i, j))
																myParameter.Set(myParameterString) : myParameterlengthString = myParameterString.ToString

															Case StorageType.Integer
																If TypeOf myRange(i, j) Is Integer Then
																	MyParameterInteger = CInt(myRange(i, j))
																ElseIf TypeOf myRange(i, j) Is Double Then
																	MyParameterInteger = CInt(myRange(i, j))
																Else
																	' Non-numeric cells leave integer parameters
																	' unchanged.
																	Exit Select
																End If
																myParameter.Set(MyParameterInteger) : myParameterlengthString = MyParameterInteger.ToString

															Case StorageType.Double

																Dim myParameterUnitDouble As Double = 1.0
																' Only these display units get a conversion; any
																' other double parameter receives the cell value as
																' it stands, with a factor of 1.0.
																Select Case myParameter.DisplayUnitType.ToString
																	Case "DUT_METERS",
																	"DUT_METERS_CENTIMETERS"
																		myParameterUnitDouble = myDisplayUnitsToMetricsFactor
																	Case "DUT_SQUARE_METERS"
																		myParameterUnitDouble = myDisplayUnitsToSquareMetricsFactor
																End Select
																' Only Double cells are written, so text in a length
																' or area column is ignored.
																If TypeOf myRange(i, j) Is Double Then
																	myParameterDouble = CDbl(myRange(i, j))
																Else
																	Exit Select
																End If

																' The cell is treated as being in display units and
																' divided by the factor. For example, 25 in a
																' square-metre column with factor f is stored as 25
																' / f.
																myParameter.Set(myParameterDouble / myParameterUnitDouble)
																myParameterlengthString = myParameterDouble.ToString

														End Select

														'______________________________________________________________________________________

													End If
												End If
											End If
										Next

									Next

								End If

							Next

							' One commit covers every created room and every parameter written in
							' the loop.
							myTransaction.Commit()
							Return Result.Succeeded
							'_______________________________________________________________
						Else
							message = "Worksheet doesn't exist in the Excel file."
							Return Result.Failed
						End If
					Else
						message = "Unable to start Excel."
						Return Result.Failed
					End If
				Else
					MsgBox("No phases found or phase is not valid.",,)
					Return Result.Failed
				End If
			End If
			message = myFUNCTION_GetResource("2006_ExcelIsStillRunning")
			Return Result.Failed
		End If

		Exit Function

		'_______________________________________________________________________________________________________________________________________________________________________________________________________

ErrorExit:
		' Error number 19771977 returns Failed without a message box; every other error is shown
		' with its number and description.
		Select Case Err.Number
			Case 19771977
			Case Else
				MsgBox("Unable to execute reviTTool command, please report this error!" & vbNewLine & vbNewLine & "Error: " & CStr(Err.Number) & " - " & Err.Description)
		End Select
		Return Result.Failed
	End Function
End Class

End Namespace
