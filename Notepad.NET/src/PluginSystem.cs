using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Windows;
using Notepad.NET.SDK;

namespace Notepad.NET
{
    /// <summary>
    /// Loads the plugin assemblies from the Plugins folder beside the program and creates every
    /// public, non-abstract plugin class in them. Service plugins are started here and stopped
    /// when the application exits. Without the folder there are no plugins.
    /// </summary>
    public static class PluginSystem
    {
        public static List<FileFilterPlugin> FilterPlugins = new List<FileFilterPlugin>();
        public static List<FileImportExportPlugin> ImportExportPlugins = new List<FileImportExportPlugin>();
        public static List<IServicePlugin> ServicePlugins = new List<IServicePlugin>();

        public static void InitializePlugins()
        {
            string folder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Plugins");
            if (!Directory.Exists(folder)) return;

            foreach (string file in Directory.GetFiles(folder, "*.dll"))
            {
                foreach (Type type in Assembly.LoadFrom(file).GetExportedTypes())
                {
                    if (type.IsAbstract || !typeof(IPlugin).IsAssignableFrom(type)) continue;

                    // One class may be of more than one kind, and is listed under each.
                    object plugin = Activator.CreateInstance(type);
                    if (plugin is FileFilterPlugin) FilterPlugins.Add((FileFilterPlugin)plugin);
                    if (plugin is FileImportExportPlugin) ImportExportPlugins.Add((FileImportExportPlugin)plugin);
                    if (plugin is IServicePlugin) ServicePlugins.Add((IServicePlugin)plugin);
                }
            }

            foreach (IServicePlugin service in ServicePlugins) service.Start();
            Application.Current.Exit += delegate
            {
                foreach (IServicePlugin service in ServicePlugins) service.Stop();
            };
        }
    }
}
