// Part of the Revit API stand-in (test support): starts the C# add-in as its OnStartup does once the licence
// check has passed. Here the check refuses, and under Mono OnStartup stops before its first line (its ribbon
// images are WPF), so tests and host runs begin behind the check: the settings (GetSettings), then the
// document handlers on the host application, as OnStartup subscribes them.
using System;
using System.Reflection;
using Autodesk.Revit.ApplicationServices;
using Autodesk.Revit.UI;

namespace RevitStub
{
    public static class AddInStart
    {
        static readonly string[] Handlers = { "DocumentOpened", "DocumentCreated", "DocumentSaved", "DocumentSavedAs", "DocumentClosing" };

        /// <summary>False when the assembly holds no WelneVia.Application.</summary>
        public static bool BehindLicenceCheck(Assembly addIn, ControlledApplication app)
        {
            var type = addIn.GetType("WelneVia.Application");
            if (type == null) return false;
            var start = Activator.CreateInstance(type);
            type.GetMethod("GetSettings").Invoke(start, null);
            type.GetField("uiApplication", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, new UIControlledApplication(app));
            foreach (var name in Handlers)
            {
                var evt = typeof(ControlledApplication).GetEvent(name);
                evt.AddEventHandler(app, Delegate.CreateDelegate(evt.EventHandlerType, start, "ControlledApplication_" + name));
            }
            return true;
        }
    }
}
