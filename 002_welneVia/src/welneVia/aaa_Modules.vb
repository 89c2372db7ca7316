Imports System.Globalization
Imports System.Resources
Imports Autodesk.Revit.DB

Namespace welneVia
''' <summary>
''' Helpers shared by the welneVia commands: licence check, localized texts and messages, list
''' sorting, unit factors and the culture switch around Excel.
''' </summary>
Public Module aaa_Modules

    ''' <summary>
    ''' Licence check: below 99 the command stops, 99 to 998 is the demo, 999 and up the full
    ''' version. Reads the stored user name and key from welneVia_Key.xml, shows the key screen
    ''' and returns 0.
    ''' </summary>
    Public Function CheckKey(ByVal application As Autodesk.Revit.ApplicationServices.Application) As Integer
        Dim UserName As String = ""
        Dim UserKey As String = ""
        ReadUserData(UserName, UserKey)

        Dim myForm As New Tool_KeyNotAvailable_FORM
        myForm.ShowDialog()
        Return 0
    End Function

    ''' <summary>
    ''' User name and key as stored in welneVia_Key.xml, section UserData; both stay as given when
    ''' the file or section is missing.
    ''' </summary>
    Public Sub ReadUserData(ByRef UserName As String, ByRef UserKey As String)
        Dim allValues As Array = xml_Settings.xmlRead_Parameter(False, 3)
        If UBound(allValues, 2) >= 1 Then
            UserName = allValues(1, 1)
            UserKey = allValues(2, 1)
        End If
    End Sub

    ''' <summary>
    ''' Text of the resource key in welneVia_Strings for the language lang_NAME.
    ''' </summary>
    Public Function myFUNCTION_GetResource(ByVal ResourceKey As String) As String
        Dim myResourceManager As New ResourceManager(my_ResStr, GetType(aaa_Modules).Assembly)
        Return myResourceManager.GetString(ResourceKey, New CultureInfo(lang_NAME))
    End Function

    ''' <summary>
    ''' Message box showing the text of a resource key.
    ''' </summary>
    Public Function myFUNCTION_MsgBox(ByVal ResourceKey As String, ByVal Buttons As MsgBoxStyle) As MsgBoxResult
        Return MsgBox(myFUNCTION_GetResource(ResourceKey), Buttons)
    End Function

    ''' <summary>
    ''' Sorts the list by a column; a second sort by the same column reverses the order. Columns
    ''' holding numbers on both rows compare as numbers.
    ''' </summary>
    Public Sub mySUB_ListViewSort(ByVal myListView As ListView, ByVal myColumn As Integer)
        Dim mySorter As ListViewColumnSorter = TryCast(myListView.ListViewItemSorter, ListViewColumnSorter)
        If mySorter IsNot Nothing AndAlso mySorter.Column = myColumn Then
            mySorter.Descending = Not mySorter.Descending
        Else
            mySorter = New ListViewColumnSorter With {.Column = myColumn}
            myListView.ListViewItemSorter = mySorter
        End If
        myListView.Sort()
    End Sub

    Private Class ListViewColumnSorter
        Implements IComparer
        Public Column As Integer
        Public Descending As Boolean

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim myText1 As String = CType(x, ListViewItem).SubItems(Column).Text
            Dim myText2 As String = CType(y, ListViewItem).SubItems(Column).Text
            Dim myResult As Integer
            If IsNumeric(myText1) And IsNumeric(myText2) Then
                myResult = CDbl(myText1).CompareTo(CDbl(myText2))
            Else
                myResult = String.Compare(myText1, myText2, True)
            End If
            If Descending Then Return -myResult
            Return myResult
        End Function
    End Class

    ''' <summary>
    ''' Factors from internal units (feet, square feet) to the display units of the document:
    ''' metres and square metres for a metric document, else feet. Returns the display unit system.
    ''' </summary>
    Public Function myFUNCTION_DisplayUnit_IM(ByVal RevitDocument As Document, ByRef FactorLength As Double, ByRef FactorArea As Double, ByRef NameLength As String, ByRef NameArea As String) As Integer
        If RevitDocument.DisplayUnitSystem = DisplayUnit.METRIC Then
            FactorLength = 0.3048
            FactorArea = 0.3048 * 0.3048
            NameLength = "m"
            NameArea = "m²"
        Else
            FactorLength = 1.0
            FactorArea = 1.0
            NameLength = "ft"
            NameArea = "ft²"
        End If
        Return RevitDocument.DisplayUnitSystem
    End Function

    ''' <summary>
    ''' Factor for a parameter's internal value: metres and square metres are converted as the room
    ''' import converts them back, every other unit stays 1.
    ''' </summary>
    Public Function myFUNCTION_ConvertUnit_IM(ByVal RevitDocument As Document, ByVal myParameter As Parameter) As Double
        Dim FactorLength, FactorArea As Double
        Dim NameLength As String = "", NameArea As String = ""
        myFUNCTION_DisplayUnit_IM(RevitDocument, FactorLength, FactorArea, NameLength, NameArea)
        Select Case myParameter.DisplayUnitType.ToString
            Case "DUT_METERS", "DUT_METERS_CENTIMETERS"
                Return FactorLength
            Case "DUT_SQUARE_METERS"
                Return FactorArea
        End Select
        Return 1.0
    End Function

    ''' <summary>
    ''' Excel is driven in English (culture 1033); returns the culture to restore afterwards.
    ''' </summary>
    Public Function myFUNCTION_XlsCultureInfo_Set() As CultureInfo
        Dim myCultureInfo As CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo(1033)
        Return myCultureInfo
    End Function

    Public Sub myFUNCTION_XlsCultureInfo_Restore(ByVal myCultureInfo As CultureInfo)
        System.Threading.Thread.CurrentThread.CurrentCulture = myCultureInfo
    End Sub

End Module
End Namespace
