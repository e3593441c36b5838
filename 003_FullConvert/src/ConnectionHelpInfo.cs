/*
 * Help for a failed connection, as the engine-information service answers it in JSON
 * (EngineInfoLoader, EngineSelectionViewModel): a message, a link to read, the caption of the
 * button that dismisses it, and the technical error text that the request carried.
 */
public sealed class ConnectionHelpInfo
{
    public string Message { get; set; }

    public string Url { get; set; }

    public string DismissText { get; set; }

    public string OriginalTechInfo { get; set; }
}
