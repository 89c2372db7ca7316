// Part of the Revit API stand-in (the CAD host is not rebuilt): attributes, enums, interfaces, exceptions.
// Enums cannot be partial: they hold every value the add-ins use. Values are the stand-in's own.
using System;
using System.Collections.Generic;

namespace Autodesk.Revit.Attributes
{
    public enum TransactionMode { Automatic, Manual, ReadOnly }
    public enum RegenerationOption { Automatic, Manual }
    public enum JournalingMode { NoCommandData, UsingCommandData }
    [AttributeUsage(AttributeTargets.Class)] public partial class TransactionAttribute : Attribute { public TransactionAttribute(TransactionMode mode) { Mode = mode; } public TransactionMode Mode { get; } }
    [AttributeUsage(AttributeTargets.Class)] public partial class RegenerationAttribute : Attribute { public RegenerationAttribute(RegenerationOption option) { Option = option; } public RegenerationOption Option { get; } }
    [AttributeUsage(AttributeTargets.Class)] public partial class JournalingAttribute : Attribute { public JournalingAttribute(JournalingMode mode) { Mode = mode; } public JournalingMode Mode { get; } }
}

namespace Autodesk.Revit.Exceptions
{
    public partial class ApplicationException : System.ApplicationException { public ApplicationException() { } public ApplicationException(string m) : base(m) { } }
    public partial class InvalidOperationException : ApplicationException { public InvalidOperationException() { } public InvalidOperationException(string m) : base(m) { } }
    public partial class ModificationOutsideTransactionException : InvalidOperationException { public ModificationOutsideTransactionException(string m) : base(m) { } }
    public partial class ArgumentException : ApplicationException { public ArgumentException() { } public ArgumentException(string m) : base(m) { } }
    public partial class ArgumentNullException : ArgumentException { public ArgumentNullException(string m) : base(m) { } }
    public partial class ArgumentOutOfRangeException : ArgumentException { public ArgumentOutOfRangeException(string m) : base(m) { } }
    /// <summary>What a pick throws when the user presses Esc (here: when no answer is left).</summary>
    public partial class OperationCanceledException : ApplicationException { public OperationCanceledException() : base("The user aborted the pick operation.") { } public OperationCanceledException(string m) : base(m) { } }
}

namespace Autodesk.Revit.DB
{
    public enum StorageType { None, Integer, Double, String, ElementId }
    public enum ParameterType { Invalid, Text, Integer, Number, Length, Area, Volume, Angle, URL, Material, YesNo }
    public enum BuiltInParameterGroup { INVALID = -1, PG_GEOMETRY = -5000000, PG_IDENTITY_DATA, PG_PLUMBING, PG_DATA }
    public enum ViewType { Undefined, FloorPlan, CeilingPlan, Elevation, ThreeD, Schedule, DrawingSheet, Report, Legend, DraftingView, AreaPlan, Section, Detail, CostReport, LoadsReport, PanelSchedule, Walkthrough, Internal }
    public enum ViewFamily { Invalid, ThreeDimensional, Walkthrough, Schedule, CostReport, LoadsReport, PanelSchedule, FloorPlan, CeilingPlan, AreaPlan, Section, Detail, Elevation, Sheet, Legend }
    public enum UnitType { UT_Undefined = -2, UT_Custom = -1, UT_Length = 0, UT_Area }
    public enum DisplayUnitType { DUT_UNDEFINED = -2, DUT_CUSTOM = -1, DUT_METERS = 0, DUT_CENTIMETERS, DUT_MILLIMETERS, DUT_FRACTIONAL_INCHES, DUT_DECIMAL_INCHES, DUT_SQUARE_METERS, DUT_SQUARE_CENTIMETERS, DUT_SQUARE_MILLIMETERS, DUT_METERS_CENTIMETERS, DUT_DECIMETERS }
    public enum ChangePriority { Annotations, DoorsOpeningsWindows, FloorsRoofsStructuralWalls, FreeStanding, Rooms, Structure, Views }
    public enum FailureProcessingResult { Continue, ProceedWithRollBack }
    public enum ConnectorType { Invalid = 0, End = 1, Curve = 2, Physical = 19, Reference = 252, AllModes = 16777215 }
    public enum FlowDirectionType { Bidirectional, In, Out }
    public enum ExportUnit { Default, Inch, Foot, Millimeter, Centimeter, Meter }
    public enum ACADVersion { Default, R2000, R2004, R2007 }
    public enum WallKind { Unknown = -1, Basic, Curtain, Stacked }
    public enum TextAlignFlags { TEF_ALIGN_LEFT = 0x40, TEF_ALIGN_RIGHT = 0x80, TEF_ALIGN_CENTER = 0x100 }
    public enum TransactionStatus { Uninitialized, Started, RolledBack, Committed, Pending, Error }
    public enum SectionType { Header, Body, Summary }
}

namespace Autodesk.Revit.UI
{
    public enum Result { Failed = -1, Succeeded = 0, Cancelled = 1 }
    public enum TaskDialogResult { None = 0, Ok = 1, Cancel = 2, Retry = 4, Yes = 6, No = 7, Close = 8, CommandLink1 = 1001, CommandLink2, CommandLink3, CommandLink4 }
    [Flags] public enum TaskDialogCommonButtons { None = 0, Ok = 1, Yes = 2, No = 4, Cancel = 8, Retry = 16, Close = 32 }
    public enum TaskDialogIcon { TaskDialogIconNone, TaskDialogIconWarning }
    public enum ContextualHelpType { None, Url, ChmFile }
    public interface IExternalCommand { Result Execute(ExternalCommandData commandData, ref string message, Autodesk.Revit.DB.ElementSet elements); }
    public interface IExternalApplication { Result OnStartup(UIControlledApplication application); Result OnShutdown(UIControlledApplication application); }
}

namespace Autodesk.Revit.UI.Selection
{
    public enum ObjectType { Nothing, Element, Edge, Face }
    public interface ISelectionFilter { bool AllowElement(Autodesk.Revit.DB.Element elem); bool AllowReference(Autodesk.Revit.DB.Reference reference, Autodesk.Revit.DB.XYZ position); }
}

namespace Autodesk.Revit.DB
{
    public interface IUpdater
    {
        void Execute(UpdaterData data);
        string GetAdditionalInformation();
        ChangePriority GetChangePriority();
        UpdaterId GetUpdaterId();
        string GetUpdaterName();
    }
    public interface IFailuresPreprocessor { FailureProcessingResult PreprocessFailures(FailuresAccessor failuresAccessor); }
    public partial class FailuresAccessor
    {
        internal List<FailureMessageAccessor> Messages = new List<FailureMessageAccessor>();
        /// <summary>
        /// Hands back the accessor's own list, which DeleteWarning edits in place; Revit returns a
        /// separate list, which deleting a warning does not change.
        /// </summary>
        public IList<FailureMessageAccessor> GetFailureMessages() => Messages;
        public void DeleteWarning(FailureMessageAccessor m) => Messages.Remove(m);
    }
    public partial class FailureMessageAccessor
    {
        public string Description { get; set; }
    }
}
