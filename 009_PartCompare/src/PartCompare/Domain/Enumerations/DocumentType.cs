namespace PartCompare.Domain.Enumerations
{
    /// <summary>
    /// Kind of the compared documents; the short names are the same values.
    /// </summary>
    public enum DocumentType
    {
        Part,
        SheetMetal,
        Assembly,
        PartDocument = Part,
        SheetMetalDocument = SheetMetal,
        AssemblyDocument = Assembly
    }
}
