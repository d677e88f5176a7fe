/*
 * Empty internal class with only a public parameterless constructor and no behavior.
 */
using System.IO.Compression;
using System.ServiceModel;
using System.ServiceModel.Discovery;
using System.Windows.Forms;


namespace AlleVia.Common.Persistence.Reflection {
    internal class NamespaceDoc {
        public NamespaceDoc() {
        }
    }
}
