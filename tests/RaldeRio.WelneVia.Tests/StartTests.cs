/*
 * Tests how WelneVia.Application loads its settings. Settings writes a keyboard layout and the
 * add-in's Lang and Unit values under HKCU, then calls GetSettings on a new Application. The
 * results are read from static members, so every class in the "WelneVia.Application" collection
 * runs without parallelism and shares one WindowsUser fixture.
 */
using System;
using Microsoft.Win32;
using RevitStub;
using Xunit;
using Application = WelneVia.Application;

namespace RaldeRio.WelneVia.Tests
{
    /// <summary>WelneVia.Application keeps its settings and time log in statics: these tests run alone, on what Windows
    /// gives every user (as the host gives it).</summary>
    [CollectionDefinition("WelneVia.Application", DisableParallelization = true)]
    public class ApplicationCollection : ICollectionFixture<WindowsUser> { }
    /// <summary>
    /// xUnit builds this fixture once for the collection, so Host.WindowsSettings runs before the
    /// first test in it.
    /// </summary>
    public class WindowsUser { public WindowsUser() => Host.WindowsSettings(); }

    [Collection("WelneVia.Application")]
    public class StartTests
    {
        /// <summary>Sets the registry values Windows would hold (Mono keeps HKCU in ~/.mono/registry) and reads them.</summary>
        internal static Application Settings(string keyboard, string lang = null, string unit = null)
        {
            // Preload value "1" holds the first keyboard layout: 00000405 yields cs-CZ below, and
            // the other tests pass 00000409.
            using (var k = Registry.CurrentUser.CreateSubKey("Keyboard Layout\\Preload")) k.SetValue("1", keyboard);
            using (var k = Registry.CurrentUser.CreateSubKey("Software\\RaldeRio WelneVia"))
            {
                // DeleteValue with false does not throw when the value is absent, so passing null
                // clears whatever an earlier test left.
                if (lang == null) k.DeleteValue("Lang", false); else k.SetValue("Lang", lang);
                if (unit == null) k.DeleteValue("Unit", false); else k.SetValue("Unit", unit);
            }
            var app = new Application();
            app.GetSettings();
            return app;
        }

        [Fact]
        public void GetSettings_TakesLanguageFromKeyboardOrLangAndUnitFromRegistry()
        {
            // The finally block restores the 00000409 layout with unit mm, so later tests in the
            // collection start from those settings.
            try
            {
                // With no Lang value, the culture follows the keyboard layout, and a missing Unit
                // reads as "mm".
                Settings("00000405");
                Assert.Equal("cs-CZ", Application.currentCulture.Name);
                Assert.Equal("mm", Application.Unit);
                // The licence library name depends on process bitness: IntPtr.Size is 8 in a
                // 64-bit process, which selects the "_64" file.
                Assert.EndsWith(IntPtr.Size == 8 ? "lmsdll_CZ_64.dll" : "lmsdll_CZ.dll", Application.LMS_DLL_NAME);

                // An explicit Lang overrides the Czech keyboard, and the library name switches to
                // its EN variant.
                Settings("00000405", "en-US", "inch");
                Assert.Equal("en-US", Application.currentCulture.Name);
                Assert.Equal("inch", Application.Unit);
                Assert.EndsWith(IntPtr.Size == 8 ? "lmsdll_EN_64.dll" : "lmsdll_EN.dll", Application.LMS_DLL_NAME);
                Assert.Equal("http://www.welnevia.example/help/index.html", Application.HelpURL);
            }
            finally { Settings("00000409", null, "mm"); }
        }

        [Fact]
        public void GetResourceString_KnownKey_MissingKeyIsNull_OrMarkedWhenFormatted()
        {
            Settings("00000409");
            Assert.Equal("Time tracking", Application.GetResourceString("Sledování času"));
            Assert.Null(Application.GetResourceString("No such key"));
            // When format arguments are passed, a missing key gives a marked string instead of
            // null.
            Assert.Equal("#Resouce(No such key)!", Application.GetResourceString("No such key", "1"));
        }

        [Fact]
        public void CheckLicense32_RefusesWhenTheLicenceLibraryCannotLoad()
        {
            var app = Settings("00000409");
            // The licence library cannot be loaded in the test environment, so the check throws
            // DllNotFoundException and leaves isDemo false.
            Assert.Throws<DllNotFoundException>(() => app.CheckLicense32());
            Assert.False(Application.isDemo);
        }
    }
}
