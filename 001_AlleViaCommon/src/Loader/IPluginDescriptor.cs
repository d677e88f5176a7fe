namespace AlleVia.Common.Loader
{
    /// <summary>
    /// Implemented by the plugin classes DynamicLoader finds in plugin assemblies.
    /// </summary>
    public interface IPluginDescriptor
    {
        string PluginName { get; }
    }
}
