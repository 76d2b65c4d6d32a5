/*
 * Extends the base plugin contract with parameterless Start and Stop methods.
 */
using System.Windows.Controls;

namespace Notepad.NET.SDK
{
    public interface IServicePlugin : IPlugin
    {
        void Start();
        void Stop();
    }
}
