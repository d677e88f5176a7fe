using System;

namespace PartCompare.GUI
{
    /// <summary>
    /// Host environment category ids an add-in registers for (written under "Environment Categories" by
    /// regasm only). The host's own ids are not at hand here, so these are placeholders of this project.
    /// </summary>
    internal static class EnvironmentCategories
    {
        public static readonly Guid Application = new Guid("2702E933-85D8-4A60-8EB9-492FADCAC9DA");
        public static readonly Guid AllDocumentEnvrionments = new Guid("17F0A1DA-7C1F-4391-AD6C-B43E00801C57");
    }
}
