' Stand-in for Microsoft Word as NetOffice drives it: the enumerations that WordExport uses, with Word's values.
Namespace Enums

    Public Enum WdRecoveryType
        wdPasteDefault = 0
    End Enum

    Public Enum WdSaveOption
        wdDoNotSaveChanges = 0
    End Enum

    Public Enum WdFindWrap
        wdFindContinue = 1
    End Enum

    Public Enum WdReplace
        wdReplaceAll = 2
    End Enum

    Public Enum WdGoToItem
        wdGoToPage = 1
    End Enum

    Public Enum WdGoToDirection
        wdGoToPrevious = 3
    End Enum

End Namespace
