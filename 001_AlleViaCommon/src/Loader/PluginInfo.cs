using System;
using System.Collections.Generic;
using System.Reflection;
using System.IO;

using AlleVia.Common.Persistence;
using AlleVia.Common.Persistence.Reflection;
using AlleVia.Common.Base;
namespace AlleVia.Common.Loader
{
    /// <summary>
    /// Represents meta information on a Plugin.
    /// </summary>
    [Serializable]
    [SerializedClass("plgsinfo")]
    public class PluginInfo:ICloneable
    {
        /// <summary>
        /// Filename of the Assembly which implements this class.
        /// </summary>
        [Serialized("asm")]
        public string Assembly;
        /// <summary>
        /// Name of the Plugin, should be unique within a namespace.
        /// </summary>
        [Serialized("name")]
        public string Name;

        /// <summary>
        /// Creates a new instance of PluginInfo.
        /// </summary>
        public PluginInfo()
        {

        }

        /// <summary>
        /// Creates a new instance of PluginInfo, with predefined 
        /// Assembly filename and Plugin name.
        /// </summary>
        /// <param name="asm">Assembly filename</param>
        /// <param name="name">Plugin name</param>
        public PluginInfo(string asm,string name)
        {
            this.Assembly=asm;
            this.Name=name;
        }

        /// <summary>
        /// Copies only the two strings, which is all the state this type holds.
        /// </summary>
        public object Clone()
        {
            return new PluginInfo(Assembly,Name);
        }
    }
    /// <summary>
    /// Class for the dynamic loading of Assemblies and Plugins.
    /// </summary>
    public class DynamicLoader :Singleton<DynamicLoader>
    {
        /// <summary>
        /// Pattern used by the one-argument overload. Only top-level files whose names match it are
        /// scanned.
        /// </summary>
        public const string PLUGIN_PATH_FILTER = "plg*.dll";
        private DynamicLoader()
        {}

        /// <summary>
        /// Looks for files that match the specific PluginPath filter
        /// in a certain directory, and returns all Plugins that 
        /// are outlined in those Assemblies.
        /// <b>Note:</b>Applies to matching generic argument only.
        /// </summary>
        /// <typeparam name="T">Generic argument, defines the base class for which to search.</typeparam>
        /// <param name="dir">Directory in which to search.</param>
        /// <returns>All matched for plugins.</returns>
        public List<Pair<T, string>> GetPluginsFromDir<T>(string dir) where T : class
        {
            return GetPluginsFromDir<T>(dir, PLUGIN_PATH_FILTER);
        }
        /// <summary>
        /// Looks for files that match the specific filter specified in a
        /// in a certain directory, and returns all Plugins that 
        /// are outlined in those Assemblies.
        /// <b>Note:</b>Applies to matching generic argument only.
        /// </summary>
        /// <typeparam name="T">Generic argument, defines the base class for which to search.</typeparam>
        /// <param name="dir">Directory in which to search.</param>
        /// <param name="filefilter">Filefilter used to search in the directory.</param>
        /// <returns>All mathched for plugins.</returns>
        public List<Pair<T, string>> GetPluginsFromDir<T>(string dir, string filefilter) where T : class
        {
            List<Pair<T, string>> plginfo=new List<Pair<T, string>>();
            // GetFiles does not recurse into subdirectories. It throws if dir does not exist, and
            // that exception is not caught here. Each result pairs a plugin with the path of the
            // file it came from.
            string[] plugins = Directory.GetFiles(dir, filefilter);
            foreach (string plugin in plugins)
            {
                List<T> lplg = GetPlugins<T>(plugin);
                foreach (T nplg in lplg)
                    plginfo.Add(new Pair<T, string>(nplg, plugin));
            }
            return plginfo;
        }

        /// <summary>
        ///  Looks for files that match the specific filter specified in a
        /// in a certain directory, and returns all Plugins that 
        /// are outlined in those Assemblies.
        /// <b>Note:</b>Applies to matching generic argument only.
        /// </summary>
        /// <typeparam name="T">Generic argument, defines the base class for which to search.</typeparam>
        /// <param name="filefilter">Filefilter used to search in the directory.</param>
        /// <returns>All mathched for plugins.</returns>
        public List<Pair<Type,string>> GetTypesFromLibDir<T>(string filefilter) where T:class
        {
            // Searches the folder holding this library's assembly, not the current working
            // directory.
            return GetTypesFromDir<T>(Path.GetDirectoryName(Assembly.GetAssembly(this.GetType()).Location), filefilter);
        }

        public List<Pair<Type, string>> GetTypesFromDir<T>(string dir, string filefilter) where T : class
        {
            List<Pair<Type, string>> plginfo = new List<Pair<Type, string>>();
            string[] plugins = Directory.GetFiles(dir, filefilter);
            foreach (string plugin in plugins)
            {
                List<Type> lplg = GetTypes<T>(plugin);
                foreach (Type nplg in lplg)
                    plginfo.Add(new Pair<Type, string>(nplg, plugin));
            }
            return plginfo;
        }

        public List<Type> GetTypes<T>(string asmpath) where T : class
        {
            List<Type> types = new List<Type>();
            try
            {
                // LoadFile throws for a relative path or a file that is not an assembly. The outer
                // catch then turns any such failure into an empty result.
                Assembly loadedAssembly = Assembly.LoadFile(asmpath);
				try
				{
					// Registration errors are ignored so that type discovery still runs for this
					// assembly.
					ClassSerializationInfoCollection.Instance.RegisterAssembly(loadedAssembly);
				}
				catch (Exception)
				{
				}
                Type[] types2 = loadedAssembly.GetExportedTypes();
                foreach (Type type2 in types2)
                {
                    // IsSubclassOf matches only classes derived from T. It is never true for T
                    // itself, and it is false when T is an interface, so types that merely
                    // implement T are not returned.
                    if (type2.IsSubclassOf(typeof(T)))
                        types.Add(type2);
                }
            }
            catch (Exception)
            { }
            return types;
        }

        /// <summary>
        /// Returns all plugins defined in a certain .net assembly.
        /// </summary>
        /// <typeparam name="T">Generic argument, defines the base class for which to search.</typeparam>
        /// <param name="asmpath">Assembly of type .NET to search in.</param>
        /// <returns>All matched plugins</returns>
        public List<T> GetPlugins<T>(string asmpath) where T:class
        {
            List<T> plugins = new List<T>();
            try
            {
                Assembly loadedAssembly = Assembly.LoadFile(asmpath);
				try
				{
					ClassSerializationInfoCollection.Instance.RegisterAssembly(loadedAssembly);
				}
				catch (Exception)
				{
				}
                Type[] types= loadedAssembly.GetExportedTypes();
                foreach (Type type in types)
                {
                    // Every exported concrete type that implements IPluginDescriptor and has a
                    // public parameterless constructor is instantiated, even when it is not a T.
                    if (type.IsAbstract || (!type.IsValueType && type.GetConstructor(Type.EmptyTypes) == null))
                        continue;
                    Type[] intfs = type.GetInterfaces();
                    foreach (Type intf in intfs)
                        if (intf == typeof(IPluginDescriptor))
                        {
                            // If a constructor throws, the rest of the assembly is skipped, and
                            // plugins already collected are still returned.
                            IPluginDescriptor desc=(IPluginDescriptor)Activator.CreateInstance(type);
                            if (desc is T)
                                plugins.Add(desc as T);
                            desc = null;
                        }
                }
            }
            catch
            { }
            return plugins;
        }
        /// <summary>
        /// Looks for certain Plugin, defined in PluginInfo,
        /// in the directory of this library.
        /// </summary>
        /// <typeparam name="T">Generic class argument, defines base class of Plugin</typeparam>
        /// <param name="psi">PluginInfo object with definition of Plugin</param>
        /// <returns>Returns specified Plugin.</returns>
        public T GetPlugin<T>(PluginInfo psi) where T:class
        {
            // Path.Combine with a single argument returns it unchanged, so the location is this
            // library's folder.
            string pluginPath = Path.Combine(
                                                Path.GetDirectoryName(Assembly.GetAssembly(this.GetType()).Location)
                                            );
            return GetPlugin<T>(psi, pluginPath);
        }

        /// <summary>
        /// Looks for certain Plugin, defined in PluginInfo,
        /// in the directory given by location.
        /// </summary>
        /// <typeparam name="T">Generic class argument, defines base class of Plugin</typeparam>
        /// <param name="psi">PluginInfo object with definition of Plugin</param>
        /// <param name="location">Directory which holds the Plugin assembly.</param>
        /// <returns>Returns specified Plugin.</returns>
        public T GetPlugin<T>(PluginInfo psi,string location) where T : class
        {
            // psi.Assembly is a file name relative to location. The name comparison is exact and
            // case-sensitive, the first match wins, and null is returned when nothing matches or
            // the load fails.
            List<T> plugins = GetPlugins<T>( Path.Combine(location,psi.Assembly));
            foreach (T plugin in plugins)
            {
                // The cast holds because GetPlugins adds only IPluginDescriptor instances.
                if (((IPluginDescriptor)plugin).PluginName == psi.Name)
                    return plugin;
            }
            return null;
        }
    }
}
