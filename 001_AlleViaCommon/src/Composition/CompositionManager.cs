using System;
using System.ComponentModel.Composition;
using System.ComponentModel.Composition.Hosting;
using System.Reflection;
using AlleVia.Common.Extensions;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Security;

namespace AlleVia.Common.Composition
{
    /// <summary>
    /// Holds one aggregate catalog feeding one container. Parts queue in a batch until Compose
    /// hands them to the container.
    /// </summary>
    public sealed class CompositionManager : IDisposable
    {
        public CompositionManager(bool isThreadSafe = false)
        {

            this.batch = new CompositionBatch();
            this.catalog = new AggregateCatalog();

            // The container reads the aggregate catalog, so sources added or cleared later change
            // what subsequent Compose calls can satisfy.
            this.container = new CompositionContainer(catalog, isThreadSafe: isThreadSafe);
        }

        AggregateCatalog catalog;

        CompositionContainer container;

        CompositionBatch batch;

        /// <summary>
        /// Part to be compose
        /// </summary>
        /// <param name="parts">类型的一个实例的数组。</param>
        public void AddParts(params object[] parts)
        {
            // The whole array is checked before any part is queued, so a null element leaves the
            // batch unchanged.
            parts.ThrowIfNullOrNullElements(nameof(parts));
            foreach (var part in parts)
            {
                batch.AddPart(part);
            }
        }

        /// <summary>
        /// Clear the parts to be compose
        /// </summary>
        public void ClearParts()
        {
            // Replacing the batch drops queued parts. Parts already passed to the container by
            // Compose are not removed.
            batch = new CompositionBatch();
        }

        /// <summary>
        /// Clear the source of compose(directory, assembly etc) 
        /// </summary>
        public void ClearCompositionSources()
        {
            catalog.Catalogs.Clear();
        }

        /// <summary>
        /// Add the directory(full path) as source of composition
        /// Sure, [MEF will give you exception if there are some invalid dll in directorie(s)]
        /// </summary>
        /// <param name="directories"></param>
        public void AddCompositionSource(params string[] directories)
        {
            directories.ThrowIfNullOrNullElements(nameof(directories));
            foreach (var directory in directories)
            {
                // If a later directory throws, catalogs already added for earlier directories in
                // this call remain.
                var c = new DirectoryCatalog(directory);
                catalog.Catalogs.Add(c);
            }
        }

        /// <summary>
        /// Add the directory(full path) as source of composition
        /// </summary>
        /// <param name="directories"></param>
        public void AddCompositionSourceSafely(params string[] directories)
        {
            directories.ThrowIfNullOrNullElements(nameof(directories));

            List<Exception> exceptions = new List<Exception>();

            foreach (var directory in directories)
            {
                // Each directory gets its own inner catalog, so one directory's assemblies are
                // grouped apart from another's.
                var innerCatalog = new AggregateCatalog();
                if (Directory.Exists(directory))
                {
                    // Only top-level *.dll files are read. Subfolders and other extensions are
                    // ignored.
                    var assemblys = Directory.EnumerateFiles(directory, "*.dll", SearchOption.TopDirectoryOnly);
                    foreach (var assembly in assemblys)
                    {
                        try
                        {
                            var assemblyCatalog = new AssemblyCatalog(assembly);
                            // Enumerating Parts makes the catalog read the assembly's types inside
                            // the try, so load failures are caught here. Assemblies with no parts
                            // are not added.
                            if (assemblyCatalog.Parts.ToList().Count > 0)
                                innerCatalog.Catalogs.Add(assemblyCatalog);
                        }
                        catch (System.Reflection.ReflectionTypeLoadException ex)
                        {
                            exceptions.Add(ex);
                        }
                        catch (BadImageFormatException ex)
                        {
                            exceptions.Add(ex);
                        }
                        catch (IOException ex)
                        {
                            exceptions.Add(ex);
                        }
                        catch (SecurityException ex)
                        {
                            exceptions.Add(ex);
                        }
                    }
                }
                // The inner catalog is added even when the directory is missing or some files
                // failed. Assemblies that loaded stay registered although the call throws
                // afterwards.
                catalog.Catalogs.Add(innerCatalog);
            }
            // Failures from every file in every directory are reported together, only after all
            // directories were processed. Exception types not caught above stop the loop at once.
            if (exceptions.Count != 0)
                throw new AggregateException($"Plugin(s) load failed", exceptions);
        }

        /// <summary>
        /// Add the assembley as source of composition
        /// </summary>
        /// <param name="assemblies"></param>
        public void AddCompositionSource(params Assembly[] assemblies)
        {
            assemblies.ThrowIfNullOrNullElements(nameof(assemblies));
            foreach (var assembly in assemblies)
            {
                var c = new AssemblyCatalog(assembly);
                catalog.Catalogs.Add(c);
            }
        }

        /// <summary>
        /// Compose parts with the source
        /// </summary>
        public void Compose()
        {
            container.Compose(batch);
        }

        /// <summary>
        /// Release the CompositionManager
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Release the CompositionManager
        /// </summary>
        void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (container != null)
                    container.Dispose();
                if (catalog != null)
                    catalog.Dispose();
            }
        }

        /// <summary>
        /// Compose parts with the assembly
        /// </summary>
        /// <param name="assembly">Compose source</param>
        /// <param name="parts">The parts to be compose parts for a type instance.</param>
        public static void Compose(Assembly assembly, params object[] parts)
        {
            Compose(assembly, false, parts);
        }

        /// <summary>
        /// Compose parts with the assembly
        /// </summary>
        /// <param name="assembly">Compose source</param>
        /// <param name="isThreadSafe">Is a thread safe?</param>
        /// <param name="parts">The parts to be compose parts for a type instance.</param>
        public static void Compose(Assembly assembly, bool isThreadSafe, params object[] parts)
        {
            parts.ThrowIfNullOrNullElements(nameof(parts));
            assembly.ThrowIfNull(nameof(assembly));

            AssemblyCatalog catalog = new AssemblyCatalog(assembly);
            // Each call builds its own catalog and container, so parts composed in separate calls
            // share no exports.
            CompositionContainer container = new CompositionContainer(catalog, isThreadSafe: isThreadSafe);

            container.ComposeParts(parts);
        }

        /// <summary>
        /// Compose parts with the directory
        /// </summary>
        /// <param name="directory">Compose source</param>
        /// <param name="parts">The parts to be compose parts for a type instance.</param>
        public static void Compose(string directory, params object[] parts)
        {
            Compose(directory, false, parts);
        }

        /// <summary>
        /// Compose parts with the directory
        /// </summary>
        /// <param name="directory">Compose source</param>
        /// <param name="isThreadSafe">Is a thread safe?</param>
        /// <param name="parts">The parts to be compose parts for a type instance.</param>
        public static void Compose(string directory, bool isThreadSafe, params object[] parts)
        {
            directory.ThrowIfNullOrEmpty(nameof(directory));
            parts.ThrowIfNullOrNullElements(nameof(parts));

            DirectoryCatalog catalog = new DirectoryCatalog(directory);
            CompositionContainer container = new CompositionContainer(catalog, isThreadSafe: isThreadSafe);

            container.ComposeParts(parts);
        }
    }
}
