namespace PartCompare
{
    /// <summary>
    /// Log levels, lowest first.
    /// </summary>
    public enum ErrorLevels
    {
        Debug,
        Info,
        Warning,
        Error
    }
}
