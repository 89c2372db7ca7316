namespace RaldeRio.LocalizationManagement
{
    /// <summary>
    /// What LocalizationManager does with a key it does not hold.
    /// </summary>
    public enum LocalizationLearningMode
    {
        ProductionRelease,
        OnDemand,
        DefaultValue
    }
}
