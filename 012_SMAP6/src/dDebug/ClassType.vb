' Lists the kinds of objects being counted; each value plus one gives its row in the debug form's
' counter grid.
Imports SMAP6
Namespace Global.dDebug
Public Enum ClassType
    Document = 0
    File_Document = 1
    DB_Document = 2
    STD_Document = 3
    USER_Document = 4
    DocArray = 5
    DB_DocArray = 6
    I_LinkArray = 7
    Category = 8
    CatDict = 9
    PropArray = 10
    CatPropArray = 11
    PropArray_Online = 12
    CatPropArray_Online = 13
End Enum
End Namespace
