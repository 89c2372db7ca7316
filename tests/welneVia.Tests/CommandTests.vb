Imports System.IO
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports RevitStub
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module TestModel
    ''' <summary>The tests' model (model.xml), loaded fresh; answers and forms of earlier tests are cleared.</summary>
    Public Function Load() As Document
        Answers.Reset()
        Return Host.Open(Path.Combine(AppContext.BaseDirectory, "model.xml"))
    End Function

    Public Function CommandData(ByVal doc As Document) As ExternalCommandData
        Return New ExternalCommandData With {.Application = New UIApplication(doc.Application) With {.ActiveUIDocument = New UIDocument(doc)}}
    End Function

    Public Function Text(ByVal doc As Document) As String
        Return ModelFile.Write(doc).ToString()
    End Function
End Module

''' <summary>Each command as the host runs it. Every command but the tools checks the licence first; no key is
''' valid here, so each stops at the key screen and leaves the model as it was.</summary>
Public Class CommandTests

    <Theory>
    <InlineData("Door_UpdateDoorParameter", Result.Succeeded)>
    <InlineData("CountElements", Result.Succeeded)>
    <InlineData("ElementProperties", Result.Succeeded)>
    <InlineData("CreateSharedParameter", Result.Succeeded)>
    <InlineData("ManageImportedCAD", Result.Succeeded)>
    <InlineData("Renumber_Doors", Result.Succeeded)>
    <InlineData("Renumber_Windows", Result.Succeeded)>
    <InlineData("Renumber_Rooms", Result.Succeeded)>
    <InlineData("Excel_Export", Result.Succeeded)>
    <InlineData("Excel_ImportRoom", Result.Succeeded)>
    <InlineData("DWG_Export", Result.Failed)>
    Public Sub Command_stops_at_the_licence_check_with_the_model_unchanged(ByVal command As String, ByVal expected As Result)
        Dim doc As Document = TestModel.Load()
        Answers.Select(300)
        Dim before As String = TestModel.Text(doc)
        Dim cmd As IExternalCommand = Activator.CreateInstance(GetType(welneVia.CountElements).Assembly.GetType("welneVia." & command))

        Assert.Equal(expected, Host.RunCommand(cmd, doc))
        Assert.Equal(before, TestModel.Text(doc))
        Assert.Single(Answers.Logged, Function(l) l.StartsWith("Form Tool_KeyNotAvailable_FORM"))
    End Sub

    <Fact>
    Public Sub Tool_About_shows_the_version_and_no_user()
        Dim doc As Document = TestModel.Load()
        Dim userName As String = Nothing, build As String = Nothing
        Forms.Answer("Tool_About_FORM", Sub(f)
                                            userName = Forms.Find(f, "TextBox_UserName").Text
                                            build = Forms.Find(f, "Label_Build").Text
                                            Forms.Set(f, "click", "button_OK")
                                        End Sub)

        Assert.Equal(Result.Succeeded, Host.RunCommand(New welneVia.Tool_About, doc))
        Assert.Equal("welneVia 2012 v5.2.0", build)
        Assert.Equal("", userName)
    End Sub

    <Fact>
    Public Sub Tool_Help_reports_the_missing_help_file()
        Assert.Equal(Result.Failed, Host.RunCommand(New welneVia.Tool_Help, TestModel.Load()))
        Assert.Contains(Answers.Logged, Function(l) l.Contains("Help file"))
    End Sub

    <Fact>
    Public Sub Tool_WebLink_says_it_cannot_open_the_web_page()
        Assert.Equal(Result.Failed, Host.RunCommand(New welneVia.Tool_WebLink, TestModel.Load()))
        Assert.Contains(Answers.Logged, Function(l) l.Contains("Unable to open Web page"))
    End Sub

    ''' <summary>WPF does not run here: OnStartup stops where it decodes the button images, before any panel. What it
    ''' reads up to there is there: the language setting, the button texts and the images.</summary>
    <Fact>
    Public Sub Ribbon_stops_at_the_WPF_images()
        Dim result As Result, err As Exception = Nothing
        Dim ui As UIControlledApplication = Host.Start(New welneVia.ShowRibbon, result, err)

        Assert.IsType(Of TypeLoadException)(err)
        Assert.Empty(ui.Panels)
        Assert.Equal("en", CStr(welneVia.xmlRead_Parameter(False, 5)(1, 1)))
        Assert.Equal("Count Elements", welneVia.myFUNCTION_GetResource("1011_1_CountElements"))
        Assert.NotNull(GetType(welneVia.ShowRibbon).Assembly.GetManifestResourceStream("welneVia.Door_UpdateDoorParameter_32.png"))
    End Sub

End Class
