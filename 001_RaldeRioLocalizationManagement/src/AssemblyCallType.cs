namespace RaldeRio.LocalizationManagement
{
    /// <summary>
    /// Which assembly LocalizationManager asks for its file location and debuggable flag.
    /// </summary>
    public enum AssemblyCallType
    {
        EntryAssembly,
        CallingAssembly,
        ExecutingAssembly,
        Other
    }
}
