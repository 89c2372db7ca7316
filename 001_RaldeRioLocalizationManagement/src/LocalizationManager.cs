using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;

namespace RaldeRio.LocalizationManagement {
    /// <summary>
    /// Localization class manager.
    /// Indoor lokalizační modul.
    /// </summary>
    public class LocalizationManager {
        #region Lokalizace
        public CultureInfo Culture { get; private set; }
        public string CultureCode { get { return Culture.Name; } }
        public Dictionary<string, string> StringResources { get; private set; }
        public AssemblyCallType CallingType { get; private set; }
        public string AssemblyFileName { get; private set; }
        public XmlDocument Xml { get; private set; }
        public string OutputFolder { get; private set; }
        public string LocalizationsFolder { get; private set; }
        public string LocalizationName { get; private set; }
        public string CountryName { get; private set; }
        public string LocalizationFileName { get; private set; }
        public LocalizationLearningMode LearningMode { get; private set; }
        public bool SupressEditorWindow { get; private set; }
        public bool IsDebuggable { get; private set; }

        /// <summary>
        /// Prazdne lokalizace.
        /// </summary>
        public int MissingTranslations {
            get {
                if (StringResources != null) {
                    var i = 0;
                    foreach (var str in this.StringResources) {
                        // A value that still begins with "@" (added from another language) or "#"
                        // (stored by DefaultValue) counts as an untranslated entry. The count is -1
                        // only when no dictionary exists, so 0 means every entry is translated.
                        if (str.Value.StartsWith("@") || str.Value.StartsWith("#")) { i++; }
                    }
                    return i;
                }
                return -1;
            }
        }
        #endregion

        /// <summary>
        /// Konstruktor tridy LocalizationManager.
        /// API - constructor for the LocalizationManager class.
        /// </summary>
        /// <param name="resourcename">Nazev resource ve ktere je lokalizace ulozena (pod kterym bude identifikovatelna).
        /// Name of the localization filename to create.</param>
        /// <param name="info">Verze kultury pro ktere bude lokalizace aktivni - odpovida slozce.
        /// Culture info that tells which localization shoudl be used.</param>
        /// <param name="type">Ktere assembly bude volano pro nalezeni spravne slozky pro lokalizacni soubory.
        /// What assembly (part of system, addin, etc.) should be called to find current object/application context.</param>
        /// <param name="mode">Jaky mod lokalizace bude zvolen pro dohledani textu v lokalizacnich souborech.
        /// What localization learning mode should be used.</param>
        public LocalizationManager(string resourcename, CultureInfo info, AssemblyCallType type, LocalizationLearningMode mode) {
            if (info == null) {
                throw new ArgumentNullException("Objekt CultureInfo nesmí být NULL");
            }
            // Every manager starts in ProductionRelease. The requested mode is applied below only
            // when the chosen assembly was built debuggable, so release builds never open editors
            // or write default values.
            LearningMode = LocalizationLearningMode.ProductionRelease;
            this.Culture = info;
            this.CallingType = type;
            this.LocalizationName = resourcename;
            this.CountryName = info.DisplayName;
            this.StringResources = new Dictionary<string, string>();


            if ((resourcename == null) || (resourcename == "")) {
                throw new ArgumentException("Nazev resource musi unikatni a neprazdny v ramci slozky do ktere bude umisten.");
            }

            #region ASSEMBLY IDENTIFICATION
            switch (type) {
                case AssemblyCallType.EntryAssembly:
                    AssemblyFileName = Assembly.GetEntryAssembly().Location;
                    this.IsDebuggable = IsInDebugMode(Assembly.GetEntryAssembly());
                    break;
                case AssemblyCallType.CallingAssembly:
                    // GetCallingAssembly resolves to the assembly whose code called this
                    // constructor, so the localization folder sits beside that caller's file.
                    AssemblyFileName = Assembly.GetCallingAssembly().Location;
                    this.IsDebuggable = IsInDebugMode(Assembly.GetCallingAssembly());
                    break;
                case AssemblyCallType.ExecutingAssembly:
                    AssemblyFileName = Assembly.GetExecutingAssembly().Location;
                    this.IsDebuggable = IsInDebugMode(Assembly.GetExecutingAssembly());
                    break;
                case AssemblyCallType.Other:
                default:
                    throw new NotSupportedException();
            }


            // A non-debuggable assembly keeps ProductionRelease whatever mode was passed in.
            if (this.IsDebuggable) {
                this.SetLearningMode(mode);
            }
            #endregion

            // Any failure here is swallowed. Xml can then stay null and LocalizationsFolder unset,
            // and the instance is still returned to the caller.
            try {
                OutputFolder = Path.GetDirectoryName(this.AssemblyFileName);
                // Files live in a "Localizations" subfolder of the assembly's directory, which is
                // created on first use.
                var directoryInfo = new DirectoryInfo(OutputFolder + "\\" + "Localizations");
                if (!directoryInfo.Exists) { directoryInfo.Create(); }
                this.LocalizationsFolder = directoryInfo.FullName;
                LoadOrCreate();
            }
            catch {
            }
        }

        /// <summary>
        /// Konstruktor tridy LocalizationManager pro pripady, kdy system nepocita s $System$Services aby slo vyzvednout assembly dat.
        /// API - constructor for the LocalizationManager class.
        /// </summary>
        /// <param name="resourcename">Nazev resource ve ktere je lokalizace ulozena (pod kterym bude identifikovatelna).
        /// Name of the localization filename to create.</param>
        /// <param name="outputFolder">Adresář v rámci kterého se budou nalézat lokalizace (bez označení kultury a verze).</param>
        /// <param name="info">Verze kultury pro ktere bude lokalizace aktivni - odpovida slozce.
        /// Culture info that tells which localization shoudl be used.</param>
        /// <param name="type">Ktere assembly bude volano pro nalezeni spravne slozky pro lokalizacni soubory.
        /// What assembly (part of system, addin, etc.) should be called to find current object/application context.</param>
        /// <param name="mode">Jaky mod lokalizace bude zvolen pro dohledani textu v lokalizacnich souborech.
        /// What localization learning mode should be used.</param>
        public LocalizationManager(string resourcename, string outputFolder, CultureInfo info, AssemblyCallType type, LocalizationLearningMode mode) {
            if (info == null) {
                throw new ArgumentNullException("Objekt CultureInfo nesmí být NULL");
            }
            LearningMode = LocalizationLearningMode.ProductionRelease;
            this.Culture = info;
            this.CallingType = type;
            this.LocalizationName = resourcename;
            this.CountryName = info.DisplayName;
            this.StringResources = new Dictionary<string, string>();


            if ((resourcename == null) || (resourcename == "")) {
                throw new ArgumentException("Nazev resource musi unikatni a neprazdny v ramci slozky do ktere bude umisten.");
            }

            #region ASSEMBLY IDENTIFICATION
            switch (type) {
                case AssemblyCallType.EntryAssembly:
                    AssemblyFileName = Assembly.GetEntryAssembly().Location;
                    this.IsDebuggable = IsInDebugMode(Assembly.GetEntryAssembly());
                    break;
                case AssemblyCallType.CallingAssembly:
                    AssemblyFileName = Assembly.GetCallingAssembly().Location;
                    this.IsDebuggable = IsInDebugMode(Assembly.GetCallingAssembly());
                    break;
                case AssemblyCallType.ExecutingAssembly:
                    AssemblyFileName = Assembly.GetExecutingAssembly().Location;
                    this.IsDebuggable = IsInDebugMode(Assembly.GetExecutingAssembly());
                    break;
                case AssemblyCallType.Other:
                default:
                    throw new NotSupportedException();
            }


            if (this.IsDebuggable) {
                this.SetLearningMode(mode);
            }
            #endregion
            try {
                // Unlike the other constructor, the folder comes from the caller. The chosen
                // assembly is used only for the debuggable check.
                OutputFolder = outputFolder;
                var directoryInfo = new DirectoryInfo(OutputFolder + "\\" + "Localizations");
                if (!directoryInfo.Exists) { directoryInfo.Create(); }
                this.LocalizationsFolder = directoryInfo.FullName;
                LoadOrCreate();
            }
            catch {
            }
        }

        /// <summary>
        /// Explicit load/create of a new LocalizationManager object
        /// </summary>
        public LocalizationManager (
            string filename,
            LocalizationLearningMode mode
            ) {
            try {
                this.LearningMode = LocalizationLearningMode.ProductionRelease;
                this.LocalizationFileName = filename;
                this.StringResources = new Dictionary<string, string>();
                this.Xml = this.LoadXmlFile (filename);
                if (this.Xml == null) { throw new ArgumentException ("XML soubor lokalizací se nepodařilo načíst."); }
                var headerNode = this.Xml.SelectSingleNode ("Resources/Header");
                this.LocalizationsFolder = Path.GetDirectoryName (filename);

                // Header attributes are read by position: index 0 is ResourceName and index 2 is
                // Language. This relies on the append order in CreateXmlFile.
                this.LocalizationName = headerNode.Attributes[0].Value;
                this.Culture = new CultureInfo (headerNode.Attributes[2].Value);

            }
            catch (Exception ex) {
                throw ex;
            }
            // jsme li v debuggmode, pak pridelit hodnotu learning modu, jinak zustava ProductionRelease
            this.IsDebuggable = IsInDebugMode (Assembly.GetCallingAssembly ());
            if (this.IsDebuggable) {
                this.SetLearningMode (mode);
            }
        }

        /// <summary>
        /// Create a new localization resource file.
        /// </summary>
        private XmlDocument CreateXmlFile(string file, string name, string language, string country) {
            // Create the XmlDocument.
            XmlDocument doc = new XmlDocument();

            // Create the XML Declaration, and append it to XML document
            XmlNode declarationNode = doc.CreateXmlDeclaration("1.0", "UTF-8", null);
            doc.AppendChild(declarationNode);

            // create header of the localization file

            XmlNode headerNode = doc.CreateElement("Header");
            XmlAttribute headerVersion = doc.CreateAttribute("Version");
            headerVersion.Value = "1.0";
            XmlAttribute headerName = doc.CreateAttribute("ResourceName");
            headerName.Value = name;
            XmlAttribute headerLanguage = doc.CreateAttribute("Language");
            headerLanguage.Value = language;
            XmlAttribute headerCountry = doc.CreateAttribute("Country");
            headerCountry.Value = country;

            // This append order (ResourceName, Version, Language, Country) is what the positional
            // reads Attributes[0] and Attributes[2] depend on. Reordering these lines changes
            // which values are loaded.
            headerNode.Attributes.Append(headerName);
            headerNode.Attributes.Append(headerVersion);
            headerNode.Attributes.Append(headerLanguage);
            headerNode.Attributes.Append(headerCountry);

            XmlNode firstNode = doc.CreateElement("Resources");
            firstNode.AppendChild(headerNode);

            // create strings element to identify it later
            XmlNode firstExampleNode = doc.CreateElement("Strings");
            firstNode.AppendChild(firstExampleNode);

            // append notes to the document
            doc.AppendChild(firstNode);

            // save document
            doc.Save(this.LocalizationFileName);

            return doc;
        }

        /// <summary>
        /// Loads Xml file into this LocalizationManager class instance.
        /// File must be already localized, so there's an exception if something goes wrong.
        /// </summary>
        private XmlDocument LoadXmlFile(string localizationFileName) {
            XmlDocument doc = null;
            try {
                // The dictionary is cleared before parsing, so a reload replaces entries instead
                // of merging. If the load then fails, the dictionary may hold only part of the
                // file.
                this.StringResources.Clear(); // cistime jiz drive nacteny obsah ...

                doc = new XmlDocument();
                doc.Load(localizationFileName);

                var headerNode = doc.SelectSingleNode ("Resources/Header");

                this.LocalizationName = headerNode.Attributes[0].Value;
                this.Culture = new CultureInfo(headerNode.Attributes[2].Value);
                this.CountryName = this.Culture.DisplayName;

                foreach (XmlNode item in doc.SelectNodes ("Resources/Strings/StringEntry")) {
                    // The key is the first attribute of each StringEntry. Save writes Key as the
                    // only attribute. A duplicate key makes Add throw, and the exception is
                    // handled by the catch below.
                    string key = item.Attributes[0].Value;
                    string value = item.InnerText;
                    this.StringResources.Add (key, value);

                }
            }
            catch (Exception e)
            {
                MessageBox.Show("Localization file load error: " + e.Message);
                // Only ProductionRelease rethrows. In the learning modes the error is shown in a
                // message box and the method returns null, so no save writes the partly read
                // dictionary over the file.
                if (this.LearningMode == LocalizationLearningMode.ProductionRelease) {
                    throw e;
                }
                doc = null;
            }
            return doc;
        }

        /// <summary>
        /// Zjisti zda je definovany parametr jako debug.
        /// </summary>
        /// <param name="FileName">fyzické jméno souboru nebo jméno Assembly v závislosti na parametru IsAssemlbyName.
        /// Physical DLL file location or a name of the assembly.</param>
        public static bool IsInDebugMode(string FileName) {
            return IsInDebugMode(FileName, false);
        }

        /// <summary>
        /// Zjisti zda je definovany parametr jako debug.
        /// </summary>
        /// <param name = "FileName">fyzické jméno souboru nebo jméno Assembly v závislosti na parametru IsAssemlbyName.
        ///             Physical DLL file location or a name of the assembly.</param>
        /// <param name="IsAssemlbyName">Vyžadováno proto, aby bylo možné spustit zjištění i v době kdy ještě není načtena dle HND, 
        /// ale zároveň je nutné řešit hC.assemblyFullName pro získání instancí modulů.</param>
        public static bool IsInDebugMode(string FileName, bool IsAssemlbyName) {
            Assembly dllAssembly;
            // With a name the assembly is loaded by identity through Assembly.Load. Otherwise
            // FileName must be a file path for Assembly.LoadFile.
            if (IsAssemlbyName) { dllAssembly = Assembly.Load(FileName); }
            else { dllAssembly = Assembly.LoadFile(FileName); }

            return IsInDebugMode(dllAssembly);
        }

        /// <summary>
        /// Zjisti zda je definovany parametr jako debug.
        /// </summary>
        /// <param name="Assembly">Assembly ke kterému se připojí objekt lokalizace.
        /// Assembly object instance.</param>
        public static bool IsInDebugMode(Assembly Assembly) {
            object[] objs = Assembly.GetCustomAttributes(typeof(DebuggableAttribute), false);
            if (objs.Length > 0 && objs[0] is DebuggableAttribute) {
                DebuggableAttribute debuggableAttribute = objs[0] as DebuggableAttribute;
                // The Default bit is tested with a mask, so other debugging flags may also be set.
                // An assembly without a DebuggableAttribute counts as not debuggable.
                if (debuggableAttribute != null && (debuggableAttribute.DebuggingFlags & DebuggableAttribute.DebuggingModes.Default) == DebuggableAttribute.DebuggingModes.Default) {
                    return true;
                }
            }
            return false;
        }


        #region SET - metody

        /// <summary>
        /// Setting a new string entry. If key name is already taken, the method will change value of the existing string.
        /// </summary>
        public bool SetString(string key, string value, bool autoxmlsave = true) {
            bool added = false;

            // Both branches set added to true, so the method always returns true. With autoxmlsave
            // it always writes the whole file.
            if (!this.StringResources.ContainsKey(key)) {
                this.StringResources.Add(key, value);
                added = true;
            }
            else {
                this.StringResources[key] = value;
                added = true;
            }

            // mas v autoxmlsave = true, pri kazdem zapisu se uloží xml a reloadne se (mohu ovlivnit pozdějším nastavením true/false)
            if (added & autoxmlsave) {
                this.Save();
            }

            return added;
        }

        #endregion

        #region GET - metody

        /// <summary>
        /// Gets formatted and parametrized localized string.
        /// API - get a formatted localization string for a specified code and optional parameters.
        /// </summary>
        public string GetString(string key, bool supressLearningMode = false, params string[] pars) {
            string text = null;
            if (this.StringResources.ContainsKey(key))
                text = string.Format(this.StringResources[key], pars);
            else if(!supressLearningMode)
                switch (this.LearningMode)
                {
                    case LocalizationLearningMode.OnDemand:
                        // The dictionary is read again only after the editor confirms that the key
                        // was stored. If the editor is cancelled, text stays null.
                        if (this.LaunchLearningEditor(key))
                            text = string.Format(this.StringResources[key], pars);
                        break;

                    case LocalizationLearningMode.DefaultValue:
                        // In DefaultValue mode a missing key is stored as "#" plus the key and
                        // saved to disk at once. For key "Title" the stored text is "#Title", and
                        // later calls return it from the dictionary.
                        if (this.SetString(key, "#" + key, true))
                            text = string.Format(this.StringResources[key], pars);
                        break;

                    case LocalizationLearningMode.ProductionRelease:
                        // The formatted placeholder wraps the key in parentheses: key "Title"
                        // gives "#(Title)". GetUnformatedString returns "#Title" instead.
                        text = string.Format("#({0})", key);
                        break;
                }
            else
                text = string.Format("#({0})", key);

            return text;
        }

        /// <summary>
        /// Gets an unformatted, no parameters localization string.
        /// API - get an unformatted localized string (regardless of any parameters) for the specified code.
        /// </summary>
        public string GetUnformatedString(string key, bool supressLearningMode = false) {
            if (this.StringResources.ContainsKey(key))
                return this.StringResources[key];
            else if (!supressLearningMode)
                switch (this.LearningMode)
                {
                    case LocalizationLearningMode.OnDemand:
                        if (this.LaunchLearningEditor(key))
                            return this.StringResources[key];
                        // In OnDemand mode, cancelling or suppressing the editor yields null
                        // rather than a placeholder.
                        return null;

                    case LocalizationLearningMode.DefaultValue:
                        if (this.SetString(key, "#" + key))
                            return this.StringResources[key];
                        return null;

                    case LocalizationLearningMode.ProductionRelease:
                        return "#" + key;

                    default:
                        return null;
                }

            // When learning is suppressed, the caller gets the unformatted placeholder and nothing
            // is written.
            return "#" + key;
        }
        #endregion

        /// <summary>
        /// Loads or creates the localization into the LocalizationManager instance.
        /// </summary>
        public void LoadOrCreate() {
            // The file name is resource name, culture code and the ".elf" extension. For resource
            // "Main" and culture "cs-CZ" it is "Main.cs-CZ.elf" inside LocalizationsFolder.
            this.LocalizationFileName = this.LocalizationsFolder + "\\" + this.LocalizationName + "." + this.CultureCode + ".elf";

            // In ProductionRelease a missing file is not created. The load is attempted anyway,
            // and its exception is rethrown from LoadXmlFile. New files are created only in the
            // learning modes.
            if (File.Exists(this.LocalizationFileName) || this.LearningMode == LocalizationLearningMode.ProductionRelease) {
                this.Xml = this.LoadXmlFile(this.LocalizationFileName);
            }
            else { // pokud ne, vytvorim novy soubor.
                this.Xml = this.CreateXmlFile(this.LocalizationFileName, this.LocalizationName, this.CultureCode, this.CountryName);
            }
        }

        /// <summary>
        /// Swiches current localization manager to a new language.
        /// Locale must exist in the localization folder under the same localization name.
        /// </summary>
        /// <param name="localizationcode">Kod jazyka, na ktery chceme prejit.</param>
        public bool SwitchToLanguage(string localizationcode) {
            // An invalid culture code makes the CultureInfo constructor throw. A failed load lands
            // here too: the caller sees false and the manager stays on its language.
            var culture = this.Culture;
            var country = this.CountryName;
            var file = this.LocalizationFileName;
            var strings = new Dictionary<string, string>(this.StringResources);
            try { // if there's a problem with the culture code specified, quit
                this.Culture = new CultureInfo(localizationcode);
                this.LocalizationFileName = this.LocalizationsFolder + "\\" + this.LocalizationName + "." + this.CultureCode + ".elf";
                this.LoadOrCreate();
                return true;
            }
            catch {
                this.Culture = culture;
                this.CountryName = country;
                this.LocalizationFileName = file;
                this.StringResources = strings;
                return false;
            }
        }

        /// <summary>
        /// Gets all localization languages as LocalizationManager class instances.
        /// </summary>
        public Dictionary<string, LocalizationManager> GetDefinedLanguages() {
            var rs = new Dictionary<string, LocalizationManager>();
            // zjistim si vsechny lokalizace
            DirectoryInfo d = new DirectoryInfo(this.LocalizationsFolder);
            foreach (FileInfo item in d.GetFiles("*.elf")) {
                // pridam ty s nazvem lokalizace (<nazev>.<kultura>.elf)
                if (Path.GetFileNameWithoutExtension(Path.GetFileNameWithoutExtension(item.Name)) == this.LocalizationName) {
                    try {
                        // Each file gets its own manager. Its learning mode is applied only if
                        // this library's caller check in that constructor finds a debuggable
                        // assembly.
                        var language = new LocalizationManager(item.FullName, this.LearningMode);
                        // A second file with the same culture code makes Add throw, and that file
                        // is skipped by the catch.
                        rs.Add (language.CultureCode, language);
                    }
                    catch {
                        // neda se preskocime
                    }
                }
            }
            return rs;
        }

        /// <summary>
        /// Reloads existing localization files from the filesystem. That way, you can replace the language file and reload it's content.
        /// </summary>
        public void Refresh () {
            // The file is read again from disk, so a replaced language file takes effect without a
            // new instance.
            this.LoadOrCreate();
        }

        /// <summary>
        /// Saves the changes of the LocalizationManager instance to it's localization file.
        /// </summary>
        public bool Save() {
            // no document or no Strings element (nothing loaded): nothing is written
            XmlNode stringsnode = Xml?.SelectSingleNode("Resources/Strings");
            if (stringsnode != null) {
                // smazu obsah existujiciho
                stringsnode.RemoveAll();
            }
            else { return false; }
            // serad je podle AZ
            foreach (var item in StringResources.OrderBy (p => p.Key)) {
                var node = Xml.CreateElement("StringEntry");
                var att = Xml.CreateAttribute("Key");
                att.Value = item.Key;
                node.Attributes.Append(att);
                node.InnerText = item.Value;
                stringsnode.AppendChild(node);
            }
            // ulozeni zpet do XML souboru
            this.Xml.Save(this.LocalizationFileName);
            return true;
        }

        /// <summary>
        /// Zničí aktuální lokalizace.
        /// </summary>
        public void Destroy () {
            // The file is deleted only in a learning mode. In ProductionRelease the call does
            // nothing.
            if (this.LearningMode != LocalizationLearningMode.ProductionRelease) {
                try {
                    FileInfo fileInfo = new FileInfo (this.LocalizationFileName);
                    fileInfo.Delete ();
                }
                catch (Exception e) {
                    MessageBox.Show ("Mazání lokalizace: " + e.Message);
                }

            }
        }

        /// <summary>
        /// Změnit learning mód v lokalizaci.
        /// </summary>
        public void SetLearningMode(LocalizationLearningMode mode) {
            LearningMode = mode;
        }

        /// <summary>
        /// Přepne lokalizaci na zadaný jazyk, pokud se liší od aktuálního.
        /// </summary>
        public void SelectLanguage (CultureInfo info) {
            if (info != null) {
                // A culture with the same name does not reload the file. A null culture is
                // ignored.
                if (this.Culture.Name != info.Name) {
                    this.SwitchToLanguage(info.Name);
                }
            }
        }

        /// <summary>
        /// Spuští editovací okno nebo editační mód lokalizace pro řetězec.
        /// </summary>
        public bool LaunchLearningEditor(string key) {
            // pokud nemuzeme volat learning Mode, tak se vubec nenacita programovane okno
            var response = false;

            // Once the user chooses to suppress the editor, the flag stays set for this instance.
            // Later missing keys then get no dialog, and OnDemand lookups return null.
            if ((!this.SupressEditorWindow) && (this.LearningMode != LocalizationLearningMode.ProductionRelease)) {
                // ok, formular je na volbu teto jedne jedine hodnoty
                var dlg = new StringEntryEditorForm (this, this.CultureCode, key, null);
                if (dlg.ShowDialog () == DialogResult.OK) {
                    // The value is saved to the file immediately through SetString's default
                    // autoxmlsave.
                    if (this.SetString (key, dlg.ResourceValue)) {
                        response = true;
                    }
                }

                if (dlg.SupressEditorWindow) { this.SupressEditorWindow = true; }
            }

            return response;
        }

        /// <summary>
        /// Spustí formulář editace celé lokalizace.
        /// </summary>
        public bool LaunchLocalizationEditor (bool setlanguage = false, string addkey = null, bool force = false) {
            // pokud nemuzeme volat learning Mode, tak se vubec nenacita programovane okno
            var response = false;

            // The non-short-circuit "|" lets force open the editor even in ProductionRelease.
            if ((this.LearningMode != LocalizationLearningMode.ProductionRelease) | force) {
                var dlg = new LanguageDefinitionsForm (this, addkey);
                response = dlg.ShowDialog () == DialogResult.OK;

                // byl stisknut ok, přepočítáme lokalizaci.
                if (response) { this.Refresh (); }

                // The switch happens only after OK, when requested, and when the form returned a
                // non-blank code.
                if (response & setlanguage && !string.IsNullOrWhiteSpace (dlg.SelectedLanguageCode)) {
                    this.SwitchToLanguage (dlg.SelectedLanguageCode);
                }
            }

            return response;
        }

        /// <summary>
        /// Spustí formulář výběru jazyka.
        /// </summary>
        public bool LaunchLanguageSelector () {
            var dlg = new SelectLanguageForm (this);
            if (dlg.ShowDialog () == DialogResult.OK) {
                // The result of SwitchToLanguage is ignored, so this returns true after OK even if
                // the switch failed.
                this.SwitchToLanguage (dlg.SelectedCountryCode);
                return true;
            }
            return false;
        }
    }
}
