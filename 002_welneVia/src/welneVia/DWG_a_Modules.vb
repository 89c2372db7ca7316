' Builds one text label from a Revit element's parameters, driven by a two-dimensional array whose
' rows give parameter name, prefix and suffix. For each column, the element's value for that name
' is read and passed through myFUNCTION_ReplaceConstants, which swaps date placeholder names for
' formatted dates. The value is then wrapped in its prefix and suffix and appended, and
' myFUNCTION_RemoveInvChar cleans the growing label according to my_Type.
Imports Autodesk.Revit.DB

Namespace welneVia
Public Module DWG_a_Modules

    Public Function myFUNCTION_xmlParameterNameValue(ByVal my_Type As Integer, ByVal xml_Parameters As Array, ByVal my_ElementVS As Element, ByVal my_DateSelected As Date) As String

        Dim temp_i As Integer
        Dim moveOn As Boolean = False
        Dim MsgName As String
        Dim Msg_Output As String
        Dim myparam As Parameter
        Dim myParamValue As String = "xXx"

        ' resets the cables label Msg 
        Msg_Output = ""
        MsgName = ""

        Dim _PARAMETER_NAME As String
        Dim _B_PREFIX As String
        Dim _A_SUFFIX As String

        ' Both loops start at index 1, so row 0 and column 0 of xml_Parameters are never read; an
        ' array dimensioned (3, 2) yields two entries.
        Dim Cconst_Max As Integer = UBound(xml_Parameters, 2)

        For temp_i = 1 To Cconst_Max
            _PARAMETER_NAME = xml_Parameters(1, temp_i)
            _B_PREFIX = xml_Parameters(2, temp_i)
            _A_SUFFIX = xml_Parameters(3, temp_i)
            ' Reset per entry so a name with no matching parameter contributes an empty value
            ' rather than the previous entry's value.
            myParamValue = ""

            For Each myparam In my_ElementVS.Parameters
                If myparam.Definition.Name = _PARAMETER_NAME Then
                    Select Case myparam.StorageType
                        Case StorageType.String
                            myParamValue = myparam.AsString()
                            ' Exit For here leaves the For Each, so the first parameter whose name
                            ' matches wins; an unhandled storage type skips the Exit and searching
                            ' continues.
                            Exit For
                        Case StorageType.Integer
                            ' Integer and Double results are implicitly converted to String, while
                            ' ElementId uses AsValueString to get display text rather than the raw
                            ' id.
                            myParamValue = myparam.AsInteger()
                            Exit For
                        Case StorageType.Double
                            myParamValue = myparam.AsDouble()
                            Exit For
                        Case StorageType.ElementId
                            myParamValue = myparam.AsValueString()
                            Exit For
                        Case Else
                    End Select
                End If
            Next

            myParamValue = myFUNCTION_ReplaceConstants(_PARAMETER_NAME, myParamValue, my_DateSelected)
            MsgName = _B_PREFIX & myParamValue & _A_SUFFIX
            Msg_Output = Msg_Output & MsgName
            ' Cleaning runs on the whole accumulated string each pass, so prefixes and suffixes
            ' are filtered too; re-cleaning already cleaned text changes nothing.
            Msg_Output = myFUNCTION_RemoveInvChar(Msg_Output, my_Type)
        Next

        myFUNCTION_xmlParameterNameValue = Msg_Output

    End Function


    ''' <summary>
    ''' Upper-case placeholders take today's date; lower-case ones take my_DateSelected, zero-padded
    ''' so month 3 becomes "03".
    ''' </summary>
    Public Function myFUNCTION_ReplaceConstants(ByVal my_xml_ParameterName As String, ByVal my_ParameterValue As String, ByVal my_DateSelected As Date) As String

        Dim _YYYY As String = "0000"
        Dim _MM As String = "00"
        Dim _DD As String = "00"
        Dim myFormattedDate As String = "00000000"
        Dim myFormattedDateUnderscore As String = "0000_00_00"
        Dim myFormattedDateDot As String = "0000.00.00"

        _YYYY = Format(my_DateSelected, "yyyy")
        _MM = Format(my_DateSelected, "MM")
        _DD = Format(my_DateSelected, "dd")
        myFormattedDate = _YYYY & _MM & _DD
        myFormattedDateUnderscore = _YYYY & "_" & _MM & "_" & _DD
        myFormattedDateDot = _YYYY & "." & _MM & "." & _DD

        Select Case my_xml_ParameterName
            Case "%DATE_ACTUAL%"
                my_ParameterValue = Format(Today(), "yyyyMMdd")
            Case "%DATE_ACTUAL_%"
                my_ParameterValue = Format(Today(), "yyyy_MM_dd")
            Case "%DATE_ACTUAL.%"
                my_ParameterValue = Format(Today(), "yyyy.MM.dd")

            Case "%YYYY%"
                my_ParameterValue = Format(Today(), "yyyy")
            Case "%MM%"
                my_ParameterValue = Format(Today(), "MM")
            Case "%DD%"
                my_ParameterValue = Format(Today(), "dd")

            Case "%date_selected%"
                my_ParameterValue = myFormattedDate
            Case "%date_selected_%"
                my_ParameterValue = myFormattedDateUnderscore
            Case "%date_selected.%"
                my_ParameterValue = myFormattedDateDot

            Case "%yyyy%"
                my_ParameterValue = _YYYY
            Case "%mm%"
                my_ParameterValue = _MM
            Case "%dd%"
                my_ParameterValue = _DD

            ' Any other name returns the parameter value unchanged.
            Case Else
        End Select

        myFUNCTION_ReplaceConstants = my_ParameterValue
    End Function


    ''' <summary>
    ''' Type 1 strips characters not allowed in Windows file names; Type 2 strips a different set
    ''' including brackets and braces.
    ''' </summary>
    Public Function myFUNCTION_RemoveInvChar(ByVal ToCheck As String, ByVal Type As Integer) As String

        ' Standart Windows file system allows these chars: ¿ @ $ % ' + - = ~ ! , ( ) ; & _ . àÀ èÈ ìÌ òÒ ùÙ êÊ 
        ' Its recommended to use digits & latin letters only (A–Z a–z 0–9)

        Dim temp_i As Integer
        Dim ToCheck_org As String = ToCheck
        Dim InvalidChars As String = ""

        'remove not allowed characters
        Select Case Type
            Case 1
                InvalidChars = "\/:*?<>|"
            Case 2
                InvalidChars = "\:{}[];<>?'~"
            Case Else
        End Select

        ' Any Type other than 1 or 2 leaves InvalidChars empty, so only spaces and quotes are removed.
        For temp_i = 1 To Len(InvalidChars)
            ' Mid is 1-based, which is why the loop runs from 1 to Len.
            ToCheck_org = Replace(ToCheck_org, Mid(InvalidChars, temp_i, 1), "")
        Next

        ' Spaces and double quotes, Chr(34), are removed for every Type, so with Type 1 "A/B C"
        ' becomes "ABC".
        ToCheck_org = Replace(ToCheck_org, " ", "")

        ToCheck_org = Replace(ToCheck_org, Chr(34), "")

        myFUNCTION_RemoveInvChar = ToCheck_org

    End Function


End Module
End Namespace
