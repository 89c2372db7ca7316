Namespace welneVia
Module aaa_Definition
    'wo alles zu finden ist:
    'datei auswählen, rechtsklick, eigenschaften, details..

    Public Const my_VersionMain As String = "2012"
    Public Const my_Build As String = "5.2.0"
    Public Const my_ShowAllMenu As Boolean = True

    Public Const my_ResStr = "welneVia.welneVia_Strings"

    'parameter übergreifende
    Public Const my_DefParPath As String = ".."
    Public Const my_DefParFile As String = "welneVia_SharedParameters.txt"
    Public Const my_Group1Name As String = "RT_Group_Door"
    Public Const my_Group3Name As String = "RT_Group_Sheet"

    ''' <summary>
    ''' Count of the door parameters 101 to 107; adding or removing one of them means changing this
    ''' number too.
    ''' </summary>
    Public Const my_Parameter1ALL As Integer = 7
    ''' <summary>
    ''' Count of the revision parameters 301 and 302, kept in step the same way.
    ''' </summary>
    Public Const my_Parameter3ALL As Integer = 2

    'parameter fenster und türen umdrehen
    Public Const my_Parameter101Name As String = "RT_Reversed"
    Public Const my_Parameter102Name As String = "RT_RoomA_Id"
    Public Const my_Parameter103Name As String = "RT_RoomA_Number"
    Public Const my_Parameter104Name As String = "RT_RoomA_Name"
    Public Const my_Parameter105Name As String = "RT_RoomB_Id"
    Public Const my_Parameter106Name As String = "RT_RoomB_Number"
    Public Const my_Parameter107Name As String = "RT_RoomB_Name"
    ''' <summary>
    ''' RT_Reversed and the two room Id parameters share type 1; all number and name parameters use
    ''' type 2.
    ''' </summary>
    Public Const my_Parameter101Type As Integer = 1
    Public Const my_Parameter102Type As Integer = 1
    Public Const my_Parameter103Type As Integer = 2
    Public Const my_Parameter104Type As Integer = 2
    Public Const my_Parameter105Type As Integer = 1
    Public Const my_Parameter106Type As Integer = 2
    Public Const my_Parameter107Type As Integer = 2

    'revision
    Public Const my_Parameter301Name As String = "RT_CurrentRevision"
    Public Const my_Parameter302Name As String = "RT_CurrentRevisionDescription"
    Public Const my_Parameter301Type As Integer = 2
    Public Const my_Parameter302Type As Integer = 2

    'Multilingual
    Public lang_NAME As String = ""

End Module
End Namespace
