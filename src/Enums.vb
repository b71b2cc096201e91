''' <summary>Values of flagSortPettern (ComboBox2's index) that the sort code names.</summary>
Public Enum FileSortPettern
    sortNone = 0
    sortShortFirstReversed = 2
    sortCodeOrderReversed = 4
End Enum

''' <summary>ListView3's columns in the order FuncBeginDrawListView3Item builds them.</summary>
Public Enum entListView3FileNumber
    FileName = 0
    FilePath = 1
    Extension = 2
    Size = 3
    CreationTime = 4
    LastWriteTime = 5
End Enum
