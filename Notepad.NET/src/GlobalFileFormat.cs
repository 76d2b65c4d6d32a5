namespace Notepad.NET
{
    /// <summary>
    /// The format of the open document, which decides how Save writes it.
    /// </summary>
    public enum GlobalFileFormat
    {
        None,
        Text,
        RTF,
        Other
    }
}
