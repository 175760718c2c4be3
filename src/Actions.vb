''' <summary>
''' Action codes with explicit values. The numbers 9 and 10 are not used, so stored or compared
''' actions must go by these listed numbers, not by their position in the list.
''' </summary>
Public Enum Actions
    Action_NoAction = 0
    Action_ImportFolder = 1
    Action_VerifyDB = 2
    Action_CompactDB = 3
    Action_RefreshFile = 4
    Action_ImportFile = 5
    Action_DBUpdate = 6
    Action_DeleteLostFiles = 7
    Action_RestoreLostPath = 8
    Action_SearchPrg = 11
    Action_DeleteTempPath = 12
    Action_MoveFile = 13
    Action_CopyFile = 14
    Action_ExtractPRG = 15
    Action_CopyToClipboard = 16
    Action_ComparePRGs = 17
End Enum
