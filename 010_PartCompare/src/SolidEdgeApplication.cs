/*
 * Holds the host application object in a static slot and exposes it to the rest of the program. It
 * also offers helpers for a registry-backed settings store and for the full names of open
 * documents. SetApplication must be called before the first read of Instance: the Lazy wrapper
 * captures whatever _application holds at that moment and keeps returning it.
 */
using PartCompare.Application.Documents;
using PartCompare.Application.Infrastructure;
using PartCompare.Application.Interfaces;
using PartCompare.Utils;
using SolidEdge.Framework.Interop;
using System;
using System.Collections.Generic;
using System.Linq;
using AssemblyDocument = SolidEdge.Assembly.Interop.AssemblyDocument;
using PartDocument = SolidEdge.Part.Interop.PartDocument;
using SMDocument = SolidEdge.Part.Interop.SheetMetalDocument;
using SeApplication = SolidEdge.Framework.Interop.Application;

namespace PartCompare
{
    public sealed class SolidEdgeApplication
    {
        #region Fields

        private static readonly Lazy<SeApplication> _lazyApplication = new Lazy<SeApplication>(() => _application);

        private static SeApplication _application = null;

        #endregion Fields        

        #region Properties

        /// <summary>
        /// Solid Edge session instance
        /// </summary>
        public static SeApplication Instance => _lazyApplication.Value;            

        /// <summary>
        /// Gets pointer to Solid Edge application instance
        /// </summary>
        public static IntPtr AppPtr => System.Runtime.InteropServices.Marshal.GetComInterfaceForObject(Instance, typeof(SeApplication));

        #endregion Properties

        #region Methods

        /// <summary>
        /// Later calls change the field, but once Instance has been read they no longer change what
        /// Instance returns.
        /// </summary>
        internal static void SetApplication(SeApplication application) => _application = application;

        /// <summary>
        /// Returns a new storage object on each call, rooted at the host's registry path plus the
        /// app's settings path.
        /// </summary>
        public static ISettingsStorage GetSettingsStorage() => new RegistrySettingsStorage(Instance.RegistryPath, AppConstants.RegistrySettingsPath);

        /// <summary>
        /// The queries are deferred, so Documents is read when the caller enumerates the result.
        /// The order is parts, then sheet metal, then assemblies, and entries with null or empty
        /// names are dropped.
        /// </summary>
        public static IEnumerable<string> GetOpenedDocuments()
        {
            var parts = Instance.Documents.OfType<PartDocument>().Select(x => x.FullName);
            var sheetmetals = Instance.Documents.OfType<SMDocument>().Select(x => x.FullName);
            var assemblies = GetOpenedAssemblies();
            var documents = parts.Concat(sheetmetals).Concat(assemblies);

            return documents.Where(x => !string.IsNullOrEmpty(x));
        }

        private static IEnumerable<string> GetOpenedAssemblies()
        {
            var assemblies = Instance.Documents.OfType<AssemblyDocument>();

            foreach (var assembly in assemblies)
            {
                // For a family-of-assemblies document, the result is the file name with the family
                // part removed, then the delimiter, then the active member's name.
                if (assembly.IsFileFamilyByDocument)
                {
                    var member = assembly.AssemblyFamilyMembers.ActiveMember;
                    var name = PathHelper.GetAssemblyNameWithoutFamily(assembly.FullName);
                    yield return $"{name}{AppConstants.AssemblyNameDelimiter}{member}";
                }
                else
                {
                    yield return assembly.FullName;
                }
            }
        }

        #endregion Methods
    }
}
