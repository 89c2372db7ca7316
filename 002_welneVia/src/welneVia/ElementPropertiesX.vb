' Shared helpers that turn a Revit element into readable text, each as one string with vbCr line
' breaks: its location, its geometry at fine detail, and its instance and type parameters. The
' parameter listers go through ParameterSetToString, which calls ParameterToString for each
' parameter. The geometry lister walks a GeometryElement and recurses into the symbol geometry of
' instances. Further helpers find a parameter or element by name, summarize types and viewports,
' page element lists through message boxes and split an integer into bytes for an RGB label.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Analysis
Imports Autodesk.Revit.UI

Namespace welneVia

    Public Class ElementPropertiesX

#Region "LIST PARAMETERS"
        ''' <summary>
        ''' Joins the instance and type listings with a blank line between them.
        ''' </summary>
        Public Shared Function ListParameters(ByVal elem As Element) As String

            Dim str_inst As String = ListParametersInst(elem)
            Dim str_type As String = ListParametersType(elem)
            Dim str As String = str_inst & vbCr & vbCr & str_type

            Return str
        End Function

        Public Shared Function ListParametersInst(ByVal elem As Element) As String

            Dim str As String = ""

            Dim params As ParameterSet = elem.Parameters

            str &= ParameterSetToString(elem.Document, params)

            Return str
        End Function

        Public Shared Function ListParametersType(ByVal elem As Element) As String

            Dim str As String = ""

            ' ObjectType is Nothing for elements without a type, and the whole type section then
            ' reads "none". Otherwise a Family Type Name line comes first, from the type's
            ' ALL_MODEL_FAMILY_NAME parameter, followed by the type's parameters.
            Dim elemType As ElementType = elem.ObjectType
            If Not (elemType Is Nothing) Then
                Dim param_type As Parameter = elemType.Parameter(BuiltInParameter.ALL_MODEL_FAMILY_NAME)
                str &= "Family Type Name: " & ParameterToString(elem.Document, param_type) & vbCr & vbCr
                Dim params As ParameterSet = elemType.Parameters
                str &= ParameterSetToString(elem.Document, params)
            Else
                str &= "none"
            End If

            Return str
        End Function


        Public Shared Function ParameterSetToString(ByVal rvtDoc As Document, ByVal params As ParameterSet) As String
            Dim str As String = ""

            ' An empty set yields the single line "<Not exist>" rather than an empty string, so
            ' the pane shows a marker instead of nothing.
            If rvtDoc Is Nothing Or params Is Nothing Or params.IsEmpty = True Then
                str = "<Not exist>" & vbCr
                Return str
            End If

            ' Writes one "Name: value" line per parameter, in the set's enumeration order.
            For Each param As Parameter In params
                Dim param_name As String = param.Definition.Name
                str &= param_name & ": " & ParameterToString(rvtDoc, param) & vbCr
            Next param

            Return str
        End Function

        Public Shared Function ParameterToString(ByVal rvtDoc As Document, ByVal param As Parameter) As String
            ' The default "none" is returned for a missing document or parameter, and it also
            ' stays when an ElementId refers to no element.
            Dim str As String = "none"

            If rvtDoc Is Nothing Or param Is Nothing Then
                Return str
            End If

            Select Case param.StorageType
                Case StorageType.Double
                    ' Double and Integer values become text by implicit conversion, so they appear
                    ' as plain numbers without unit formatting.
                    str = param.AsDouble()

                Case StorageType.ElementId
                    'find the name of the cetegory
                    Dim id As ElementId = param.AsElementId()
                    ' An ElementId value is shown as the referenced element's name instead of the
                    ' raw id.
                    Dim elem As Element = rvtDoc.Element(id)
                    If Not (elem Is Nothing) Then
                        str = elem.Name
                    End If

                Case StorageType.Integer
                    str = param.AsInteger()

                Case StorageType.String
                    str = param.AsString()

                Case StorageType.None
                    str = param.AsValueString()

            End Select

            Return str
        End Function

        ''' <summary>
        ''' Searches by exact definition name and returns the first match in the set's order, or
        ''' Nothing when the set is empty or no name matches.
        ''' </summary>
        Public Shared Function FindParameter(ByVal elem As Element, ByVal targetName As String) As Parameter
            Dim params As ParameterSet = elem.Parameters

            If params.IsEmpty Then
                Return Nothing
            End If

            For Each param As Parameter In params
                Dim param_name As String = param.Definition.Name
                If param_name = targetName Then
                    Return param
                End If
            Next param
            Return Nothing
        End Function

#End Region
#Region "LIST GEOMETRY"
        Public Shared Function ListGeometry(ByVal rvtApp As Autodesk.Revit.ApplicationServices.Application, ByVal elem As Element) As String

            Dim str As String = ""

            Dim geomOptions As Options = rvtApp.Create.NewGeometryOptions()
            ' Fine detail level requests the most detailed geometry representation the element
            ' offers.
            geomOptions.DetailLevel = DetailLevels.Fine
            Dim geomElem As GeometryElement = elem.Geometry(geomOptions)

            ' Elements without geometry return Nothing here, which gives a one-line notice instead
            ' of a listing.
            If geomElem Is Nothing Then
                str &= "Geometry property is not available."
                Return str
            End If

            str = GeometryElementToString(geomElem)

            Return str
        End Function

        Public Shared Function GeometryElementToString(ByVal geomElem As GeometryElement) As String
            ' The count covers only this level, and objects inside instances are counted in their
            ' own recursive call. For example, one GeometryInstance holding two solids prints a
            ' count of 1, then a count of 2.
            Dim geomObjects As GeometryObjectArray = geomElem.Objects
            Dim str As String = ""

            str &= "Total number of GeometryObject: " & geomObjects.Size.ToString() & vbCr

            For Each geomObj As GeometryObject In geomObjects
                ' Solids are listed and instances are descended into, and types not matched below
                ' get a marker line with their class name.
                If TypeOf geomObj Is Solid Then
                    Dim geomSolid As Solid = geomObj
                    str &= GeometrySolidToString(geomSolid)
                ElseIf TypeOf geomObj Is GeometryInstance Then
                    str &= "-  [Geometry.Instance]  -" & vbCr
                    Dim instance As GeometryInstance = geomObj
                    ' SymbolGeometry is the family symbol's geometry, and the recursive call
                    ' handles any instances nested inside it.
                    Dim symbolGeomElem As GeometryElement = instance.SymbolGeometry
                    str &= GeometryElementToString(symbolGeomElem)
                ElseIf TypeOf geomObj Is Curve Then
                    Dim geomCurve As Curve = geomObj
                ElseIf TypeOf geomObj Is Mesh Then
                    Dim geomMesh As Mesh = geomObj
                Else
                    str &= "  *** unkown geometry type" & geomObj.GetType().ToString()
                End If

            Next geomObj

            Return str
        End Function

        Public Shared Function GeometrySolidToString(ByVal solid As Solid) As String

            ' Prints "Face i/n" for each face, then one numbered line per edge loop; for example,
            ' a simple box gives 6 faces, each with one EdgeLoop[1] line.
            Dim str As String = "-  [Geometry.Solid]  -" & vbCr & vbCr
            ' faces
            Dim faceArr As FaceArray = solid.Faces

            str &= "Total number of faces: " & faceArr.Size.ToString() & vbCr

            Dim idx As Integer = 0
            For Each faceItem As Face In faceArr
                idx += 1
                str &= "Face " & idx & "/" & faceArr.Size.ToString & vbCr

                ' edge loops
                Dim edgeArryArry As EdgeArrayArray = faceItem.EdgeLoops
                Dim edgeArry As EdgeArray
                Dim idx_B As Integer = 0
                For Each edgeArry In edgeArryArry
                    idx_B += 1
                    str &= "    EdgeLoop[" & idx_B.ToString & "] "

                    str &= vbCr

                Next edgeArry
            Next faceItem

            Return str
        End Function

        Public Shared Function PointToString(ByVal pt As XYZ) As String
            ' Uses three decimals per coordinate, so (1.23456, 0, -2) becomes "(1.235, 0.000,
            ' -2.000) ", and the decimal separator follows the current culture.
            Dim str As String = "(" & pt.X.ToString("F3") & ", " & pt.Y.ToString("F3") & ", " & pt.Z.ToString("F3") & ") "

            Return str
        End Function
#End Region

#Region "LIST LOCATION"
        ''' <summary>
        ''' Curve-based elements give their two end points and point-based elements their single
        ''' point. Coordinates use default number formatting, not the three-decimal PointToString.
        ''' </summary>
        Public Shared Function ListLocation(ByVal elem As Element) As String
            Dim str As String = ""
            Dim loc As Location = elem.Location
            If loc Is Nothing Then
                str &= "Location property is not available."
                Return str
            End If

            If TypeOf loc Is LocationCurve Then
                Dim locCurve As LocationCurve = loc
                ' EndPoint(0) and EndPoint(1) are the start and end of the location curve.
                Dim startPt As XYZ = locCurve.Curve.EndPoint(0)
                Dim endPt As XYZ = locCurve.Curve.EndPoint(1)
                str &= "LocationCurve" & vbCr
                str &= "Start Point: " & startPt.X & ", " & startPt.Y & ", " & startPt.Z & vbCr
                str &= "End   Point: " & endPt.X & ", " & endPt.Y & ", " & endPt.Z
            ElseIf TypeOf loc Is LocationPoint Then
                Dim locPoint As LocationPoint = loc
                Dim pt As XYZ = locPoint.Point
                str &= "LocationPoint" & vbCr
                str &= "Points: " & pt.X & ", " & pt.Y & ", " & pt.Z & vbCr
            Else
                str &= "It is neither LocationCurve nor LocationPoint."
            End If
            Return str
        End Function

#End Region

        ''' <summary>
        ''' Shows the type and name of each element in message boxes of up to 100 lines, so a large
        ''' set is paged; for example, 250 elements give boxes of 100, 100 and 50 lines.
        ''' </summary>
        Public Shared Sub ListElements(ByVal elemSet As ElementSet)
            Dim str As String = "-  [Elements (" & elemSet.Size.ToString() & ")]  -" & vbCr & vbCr
            Dim idx As Integer = 0
            Dim str_1 As String = ""

            For Each elem As Element In elemSet
                str_1 &= elem.GetType().ToString() & " " & elem.Name & vbCr
                idx += 1
                ' Resetting the counter and buffer after each box makes the next page start empty.
                If idx = 100 Then
                    MsgBox(str & str_1)
                    idx = 0
                    str_1 = ""
                End If
            Next elem

            If idx > 0 Then
                MsgBox(str_1)
            End If

        End Sub

        ''' <summary>
        ''' return a string that summarizes the given element, for user output
        ''' </summary>
        Public Shared Function ElementSummaryStr(ByVal elem As Element) As String
            Dim str As String = ""
            Dim param As Parameter
            Dim doc As Document = elem.Document

            ' Element types read as "family: type" from the family and symbol name parameters.
            ' Viewports, recognised by category name, read as "category: view name" from their
            ' category id and view name parameters. Any other element gives an empty string.
            If TypeOf elem Is ElementType Then
                param = elem.Parameter(BuiltInParameter.SYMBOL_FAMILY_NAME_PARAM)
                Dim str1 As String = ParameterToString(doc, param)

                param = elem.Parameter(BuiltInParameter.SYMBOL_NAME_PARAM)
                Dim str2 As String = ParameterToString(doc, param)
                str = str1 & ": " & str2

            ElseIf Not elem.Category Is Nothing AndAlso elem.Category.Name = "Viewports" Then
                param = elem.Parameter(BuiltInParameter.VIEWPORT_VIEW_NAME)
                Dim str1 As String = ParameterToString(doc, param)

                param = elem.Parameter(BuiltInParameter.VIEWPORT_CATEGORY_ID_PARAM)
                Dim str2 As String = ParameterToString(doc, param)
                str &= str2 & ": " & str1
            End If

            Return str
        End Function

        ''' <summary>
        ''' Returns the first element in the set whose Name equals the target, or Nothing if none
        ''' does.
        ''' </summary>
        Public Shared Function FindElementOfName(ByVal elemSet As ElementSet, ByVal targetName As String) As Element

            For Each elem As Element In elemSet
                If elem.Name = targetName Then
                    Return elem
                End If
            Next elem

            Return Nothing
        End Function


#Region "CONVERT Integer to RGB  and  integer to String"
        ''' <summary>
        ''' BitConverter.GetBytes gives the integer's four bytes in machine byte order, and the
        ''' first three are shown. On little-endian hardware bs(0) is the lowest byte, so 255 prints
        ''' "(RGB: 255 0 0)".
        ''' </summary>
        Public Shared Function IntegerToRGBString(ByVal ival As Integer) As String
            Dim bs() As Byte = Nothing
            IntegerToRGB(ival, bs)
            Dim str As String = " (RGB: " & bs(0).ToString() & " " & bs(1).ToString() & " " & bs(2).ToString() & ")"
            Return str
        End Function

        ''' <summary>
        ''' Replaces the passed array with a new four-byte array, so callers need not size it
        ''' beforehand.
        ''' </summary>
        Public Shared Sub IntegerToRGB(ByVal ival As Integer, ByRef bs() As Byte)
            bs = BitConverter.GetBytes(ival)
        End Sub
#End Region

    End Class
End Namespace
