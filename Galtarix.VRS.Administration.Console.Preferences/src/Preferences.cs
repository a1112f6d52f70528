namespace Galtarix.VRS.Administration.Console.Preferences
{
    /// <summary>
    /// Callback that asks the host to update the shared elements (profiles, training data) now.
    /// </summary>
    public delegate void UpdateNow();

    /// <summary>
    /// Callback that asks the host to refresh panel access after the demo mode changed.
    /// </summary>
    public delegate void SetPanelAccess();
}
