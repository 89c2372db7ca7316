' Gathers every non-type element of the active document whose category is Doors, Rooms or Areas
' into three separate element sets. These sets go, with the document and an extra empty set, to
' Excel_Export_FORM.myFUNCTION_CreateExcel. Elements are scanned once through a filtered collector
' and sorted by comparing their category ids with the document's built-in categories. A CheckKey
' result below 99 ends the command with success before any work. Any error shows a message with
' its number and description, then returns Failed.
Imports Autodesk.Revit
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports System.IO
Imports System.Windows.Forms ' muss hier kopiert werden, denn VB übernimmt sonst in der Vererbung das forms-label Twice
Imports System.Drawing

#Region " "

Namespace welneVia
<Transaction(TransactionMode.Automatic), Journaling(JournalingMode.UsingCommandData), Regeneration(RegenerationOption.Manual)>
Public Class Excel_Export
    Implements IExternalCommand

#Region " "
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        On Error GoTo _err_


        'revit application & document
        Dim rvtApp As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
        Dim rvtDoc As Document = commandData.Application.ActiveUIDocument.Document

        If CheckKey(rvtApp) < 99 Then Return Result.Succeeded

        Dim collector As FilteredElementCollector
        Dim iterator As System.Collections.IEnumerator
        Dim elem As Element

        ' Passing True inverts the filter, so the collector yields elements that are not element
        ' types.
        Dim filter As New ElementIsElementTypeFilter(True)
        collector = New FilteredElementCollector(rvtDoc)
        collector.WherePasses(filter)

        iterator = collector.GetElementIterator()

        Dim elemSet_Doors As ElementSet = rvtApp.Create.NewElementSet
        Dim elemSet_Rooms As ElementSet = rvtApp.Create.NewElementSet
        Dim elemSet_Areas As ElementSet = rvtApp.Create.NewElementSet

        Dim cate_Door As Category = rvtDoc.Settings.Categories.Item(BuiltInCategory.OST_Doors)
        Dim cate_Room As Category = rvtDoc.Settings.Categories.Item(BuiltInCategory.OST_Rooms)
        Dim cate_Area As Category = rvtDoc.Settings.Categories.Item(BuiltInCategory.OST_Areas)

        While iterator.MoveNext()
            elem = CType(iterator.Current, Element)


            ' Skips ElementType objects, repeating the rule of the inverted filter on each
            ' element.
            If TypeOf elem Is ElementType Then Continue While

            ' Filter Category

            If Not elem.Category Is Nothing Then
                ' The category id is compared with each of the three built-in category ids in
                ' turn, and an element without a category is never added to any set.
                Dim cate As Category = elem.Category

                ' 1 Tueren

                If cate.Id.Equals(cate_Door.Id) Then
                    elemSet_Doors.Insert(elem)
                End If

                ' 2 Raeume
                If cate.Id.Equals(cate_Room.Id) Then
                    elemSet_Rooms.Insert(elem)
                End If

                ' 3 Flaechen
                If cate.Id.Equals(cate_Area.Id) Then
                    elemSet_Areas.Insert(elem)
                End If
            End If

        End While


        ' export als Excel openen -----------------
        Dim elemSet_2 As ElementSet = commandData.Application.Application.Create.NewElementSet

        ' The form object is created here only to run myFUNCTION_CreateExcel and is not shown from
        ' this method.
        Dim xlForm As New Excel_Export_FORM
        With xlForm
            .myFUNCTION_CreateExcel(rvtDoc, elemSet_2, elemSet_Doors, elemSet_Rooms, elemSet_Areas)
        End With

        ' return
        Return Result.Succeeded

_exit_:
        Return Result.Failed

_err_:
        MsgBox("Unable to export items to Excel. Please try again." & vbCrLf & vbCrLf & "Error: " & Err.Number & " - " & Err.Description)
        GoTo _exit_

    End Function
#End Region

End Class
End Namespace
#End Region
