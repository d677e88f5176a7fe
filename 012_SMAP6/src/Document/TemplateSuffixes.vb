Namespace Document
''' <summary>
''' Enumeration of the database document's suffixes.
''' </summary>
''' <remarks>
''' The numbers are fixed and will be written into the .csr and .partver file each time they persist.
''' </remarks>
Public Enum TemplateSuffixes
    ''' <summary>
    ''' The numbers are written into .csr and .partver files, so never renumber or reuse a value.
    ''' </summary>
    None = 0
    Template = 1 ' default for templates (within document-costings)
    Create = 2
    Import = 3
    PlaceAndPlausibility = 4 ' document for place&checks, moving is now controlled by idx-file time-change
End Enum
End Namespace
