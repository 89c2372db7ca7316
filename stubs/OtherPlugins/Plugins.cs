// Stand-ins for three other products' Revit plug-ins that the add-in starts and asks for ribbon
// buttons (FamilyDownloaderPlugin, RevitCasua, ScaleMinerPlugin). They are not part of this
// project: only the members the add-in calls; each adds the button it is asked for.
using System.Collections.Generic;
using Autodesk.Revit.UI;

namespace FamilyDownloaderPlugin
{
    public class ApplicationFamilyDownloaderPlugin
    {
        public static void OnStartupWelneVia(UIControlledApplication application, string resourceName, Dictionary<string, object> settings)
        {
            // the plug-in's own start (its resources, its commands) is not part of this project
        }
    }

    public class CommandFamilyDownloaderPlugin
    {
        public static PushButton CreatePushButton(RibbonPanel panel, ContextualHelp help, string name, string text, string toolTip)
        {
            return OtherPlugins.Button.Add(panel.AddItem(OtherPlugins.Button.Data(typeof(CommandFamilyDownloaderPlugin), name, text)), help, toolTip);
        }
    }
}

namespace RevitCasua
{
    public class CasuaApplication
    {
        public static void OnStartupWelneVia(UIControlledApplication application, string resourceName, Dictionary<string, object> settings)
        {
            // the plug-in's own start (its resources, its commands) is not part of this project
        }
    }

    public class LegendCommand
    {
        public static PushButton CreatePushButton(SplitButton splitButton, ContextualHelp help, string name, string text, string toolTip)
        {
            return OtherPlugins.Button.Add(splitButton.AddPushButton(OtherPlugins.Button.Data(typeof(LegendCommand), name, text)), help, toolTip);
        }
    }
}

namespace ScaleMinerPlugin
{
    public class ApplicationScaleMinerPlugin
    {
        public static void OnStartupWelneVia(UIControlledApplication application, string resourceName, Dictionary<string, object> settings)
        {
            // the plug-in's own start (its resources, its commands) is not part of this project
        }
    }

    public class CommandScaleMinerPlugin
    {
        public static PushButton CreatePushButton(RibbonPanel panel, ContextualHelp help, string name, string text, string toolTip)
        {
            return OtherPlugins.Button.Add(panel.AddItem(OtherPlugins.Button.Data(typeof(CommandScaleMinerPlugin), name, text)), help, toolTip);
        }
    }
}

namespace OtherPlugins
{
    static class Button
    {
        public static PushButtonData Data(System.Type command, string name, string text)
        {
            return new PushButtonData(name, text, command.Assembly.Location, command.FullName);
        }

        public static PushButton Add(RibbonItem item, ContextualHelp help, string toolTip)
        {
            PushButton button = item as PushButton;
            button.ToolTip = toolTip;
            button.SetContextualHelp(help);
            return button;
        }
    }
}
