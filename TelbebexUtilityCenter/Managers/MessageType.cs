namespace TelbebexUtilityCenter.Managers
{
    /// <summary>The kind (colour) of a log line; spellings of one kind share its value.</summary>
    public enum MessageType
    {
        Normal, LogEntry, Info, Information = Info, OK, Success = OK, Good = OK, Attention, Warning, Error, E = Error,
    }
}
