/*
 * Abstract plugin base whose ProcessFile takes a file path and returns a boolean.
 */
namespace Notepad.NET.SDK
{
    public abstract class FileFilterPlugin : IPlugin
    {
        public abstract string Name { get; }
        public abstract string SupportURL { get; }

        public abstract bool ProcessFile(string file);
    }
}
