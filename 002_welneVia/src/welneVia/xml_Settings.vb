' Reads add-in settings from XML files beside the assembly into two-dimensional string tables.
' xmlRead_Parameter maps a section number to a file, an element name and an expected attribute
' count. It then collects the attribute values of each matching element that has exactly that many
' attributes, with one column per element. Problems are shown in message boxes, and the function
' returns a partly or fully empty table instead of throwing. xmlRead walks a file at a fixed path
' without keeping any values. XMLWrite writes a small sample file to the working directory.
Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Text
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Xml

Namespace welneVia
Public Module xml_Settings

    ''' <summary>
    ''' The result is indexed (row, column). Rows 1 to xml_Rows hold attribute values in document
    ''' order, while row 0, row xml_Rows+1 and column 0 stay Nothing. For example, section 2 with
    ''' two valid elements of three attributes each yields a (4,2) array, with values at (1..3,1)
    ''' and (1..3,2).
    ''' </summary>
    Public Function xmlRead_Parameter(ByVal my_Debug As Boolean, ByVal internal_xml_node As Integer) As Array

        Dim Debug As Boolean = my_Debug
        Dim boolLog As Boolean = False

        Dim xml_Rows As Integer
        Dim xml_Node As String
        Dim xml_File As String
        Dim SettingsArray As String(,)

        ' Only section numbers 1 to 11 are known. Any other number returns a (1,0) array holding
        ' only Nothing, and no message is shown.
        Select Case internal_xml_node
            Case 1
                xml_File = "welneVia_Settings.xml"
                xml_Rows = 5
                xml_Node = "UpdateParameter_Door"

            Case 2 'for procedure room rotation > swing adjustments
                xml_File = "welneVia_Settings.xml"
                xml_Rows = 3
                xml_Node = "UpdateSwingParameter_Door"

            Case 3 'read welneVia Key XML file
                xml_File = "welneVia_Key.xml"
                xml_Rows = 2
                xml_Node = "UserData"

            Case 4 'room import module
                xml_File = "welneVia_Settings.xml"
                xml_Rows = 3
                xml_Node = "RoomImport_Parameter"

            Case 5 'language
                xml_File = "language.xml"
                xml_Rows = 1
                xml_Node = "ui_language"

            Case 6 'DWG_export_settings
                xml_File = "welneVia_Settings.xml"
                xml_Rows = 6
                xml_Node = "DWGexport_Settings"

            Case 7 'DWG_export_options
                xml_File = "welneVia_Settings.xml"
                xml_Rows = 7
                xml_Node = "DWGexport_Options"

            Case 8 'DWG_Sheet/Layout filename
                xml_File = "welneVia_Settings.xml"
                xml_Rows = 3
                xml_Node = "FileName"

            Case 9 'Sheet_update settings
                xml_File = "welneVia_Settings.xml"
                xml_Rows = 1
                xml_Node = "SheetUpdate_Settings"

            Case 10 'Sheet_update parameters
                xml_File = "welneVia_Settings.xml"
                xml_Rows = 4
                xml_Node = "SheetParameter"

            Case 11 'Sheet_update Name
                xml_File = "welneVia_Settings.xml"
                xml_Rows = 3
                xml_Node = "SheetName"

            Case Else
                Dim EmptyArray(1, 0) As String
                Return EmptyArray

        End Select

        'redim array
        ReDim SettingsArray(xml_Rows + 1, 0)

        'set xml path
        Dim xmlPath As String
        xmlPath = Assembly.GetExecutingAssembly.Location
        ' The settings files must lie beside the add-in; the assembly file must be named
        ' welneVia.dll for the name to be replaced.
        xmlPath = xmlPath.Replace("welneVia.dll", xml_File)

        'check if file exist - if not, empty array will be returned
        If Dir(xmlPath) = "" Then
            ' Dir returns an empty string when the file is absent. The caller then gets the
            ' preallocated one-column table of Nothing, and no message is shown.
            Return SettingsArray
        End If

        'get array filled with setting values
        Try
            Dim iNode As Integer = 0
            Dim iRevitType As Integer = 0
            Dim reader = New XmlTextReader(xmlPath)
            ' With no resolver set, external DTDs and entities referenced by the file are not
            ' fetched.
            reader.XmlResolver = Nothing

            While reader.Read()
                Select Case reader.NodeType

                    Case XmlNodeType.Element
                        'only file correct section is found
                        Dim XMLnodeName As String = reader.Name

                        ' The name match is case-sensitive and ignores nesting, so every element
                        ' with this name anywhere in the file counts.
                        If XMLnodeName = xml_Node Then
                            boolLog = True  'xml node was found

                            'check count of parameters
                            If reader.AttributeCount = xml_Rows Then

                                'reset parameter row
                                iNode = 0
                                ' Only elements with the right attribute count get a column. An
                                ' element with the wrong count is reported but does not advance
                                ' this index.
                                iRevitType = iRevitType + 1

                                'get values
                                While reader.MoveToNextAttribute()
                                    iNode = iNode + 1
                                    Dim sName = reader.Name
                                    Dim sValue = reader.Value

                                    ' ReDim Preserve can only grow the last dimension, which is
                                    ' why each element becomes a column rather than a row.
                                    ReDim Preserve SettingsArray(xml_Rows + 1, iRevitType)
                                    SettingsArray(iNode, iRevitType) = sValue

                                End While
                            Else
                                MsgBox("ERROR in welneVia XML setting file - [" & xml_Node & "]" & vbCrLf & vbCrLf _
                                    & "Number of parameters is not correct." & vbCrLf _
                                    & "Required: " & xml_Rows & vbCrLf _
                                    & "Actual  : " & reader.AttributeCount)
                                ' A later valid element sets the flag again, so the flag reflects
                                ' only the last matching element. If a valid element is followed
                                ' by an invalid one, the final check discards the valid data too.
                                boolLog = False

                            End If

                        End If
                End Select

            End While

            ' close reader
            reader.Close()
            reader = Nothing

        Catch ex As Exception
            ' Clearing the flag makes the final check also show the section message and cut the
            ' table back to column 0.
            MsgBox("Reading XML setting file failed!")
            boolLog = False

        End Try

        'check if section in XML file is there
        If boolLog = True Then
        Else
            ' Preserving only column 0 drops every collected column, so callers receive a table of
            ' Nothing.
            ReDim Preserve SettingsArray(xml_Rows + 1, 0)
            MsgBox("ERROR in welneVia XML setting file - [" & xml_Node & "]" & vbCrLf & vbCrLf _
                & "Section is missing OR wrong in the XML setting file.")

        End If


        Return SettingsArray

    End Function


    Public Sub xmlRead()
        Dim Path As String
        ' The path is absolute and fixed, so this routine does not follow the add-in's location
        ' the way xmlRead_Parameter does.
        Path = "C:\test\welneVia\_welneVia\project\bin\welneVia_Settings.xml"
        Dim reader = New XmlTextReader(Path)
        reader.XmlResolver = Nothing

        While reader.Read()
            Select Case reader.NodeType
                Case XmlNodeType.Element

                    ' Read attributes in "key = "value"" pattern
                    If reader.AttributeCount > 0 Then
                        ' Stepping through the attributes only advances the reader, and no name or
                        ' value is kept.
                        While reader.MoveToNextAttribute()
                        End While
                    End If

                ' These node types are matched but have no action, so their content is skipped.
                Case XmlNodeType.Attribute
                Case XmlNodeType.Text
                Case XmlNodeType.CDATA
                Case XmlNodeType.EntityReference
                Case XmlNodeType.Entity
                Case XmlNodeType.ProcessingInstruction
                Case XmlNodeType.Comment
            End Select
        End While

        ' close reader
        reader.Close()
        reader = Nothing

    End Sub

    ''' <summary>
    ''' The file name is relative, so the output lands in the process's current working directory
    ''' and is encoded as UTF-16 through UnicodeEncoding.
    ''' </summary>
    Private Sub XMLWrite()
        ' create UnicodeEncoding
        Dim textEncoding As UnicodeEncoding = New UnicodeEncoding()

        ' create XmlTextWriter
        Dim writer As XmlTextWriter = New XmlTextWriter("quickie.xml", textEncoding)
        With writer
            ' activate indentation for better visibility
            .Formatting = System.Xml.Formatting.Indented
            ' Each nesting level is indented by four spaces, because Indented formatting is on.
            .Indentation = 4

            ' start document
            .WriteStartDocument()

            ' write root node
            .WriteStartElement("Personen")

            ' Each Person element gets three attributes.
            .WriteStartElement("Person")
            .WriteAttributeString("Titel", "Dr.")
            .WriteAttributeString("Name", "Meyer")
            .WriteAttributeString("Vorname", "Hans")
            .WriteEndElement()

            .WriteStartElement("Person")
            ' An empty value is still written as an attribute.
            .WriteAttributeString("Titel", "")
            .WriteAttributeString("Name", "Schmidt")
            .WriteAttributeString("Vorname", "Carlos")
            .WriteEndElement()

            ' end root node
            .WriteEndElement()

            ' close writer
            .Close()

        End With

    End Sub


End Module
End Namespace
