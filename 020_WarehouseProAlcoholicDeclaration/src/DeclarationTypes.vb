''' <summary>
''' What the main window prepares: the retail declarations № 7 (alcoholic products) and № 8 (beer,
''' cider, poiret and mead), the journal of retail sales, and the excise stamps to check on the
''' FSRAR site.
''' </summary>
Public Enum DeclarationTypes
    Declaration37
    Declaration38
    Journal
    FsrarCheck
End Enum
