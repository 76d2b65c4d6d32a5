/*
 * Minimal plugin contract exposing a name and a support URL as strings.
 */
using System.Windows.Controls;

namespace Notepad.NET.SDK
{
    public interface IPlugin
    {
         string Name { get; }
         string SupportURL { get; }
    }
}
