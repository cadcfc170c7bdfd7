' Image indexes for icons; Default and Category both map to index 0.
Namespace EntityManagerCore
Friend Enum ImageIcons
    [Default] = 0
    Category = 0
    UnusedPlaceholder = 1
    Display = 2
    AdhocOnly = 3
    ComputeMethodOnly = 4
    AdhocCompute = 5
End Enum
End Namespace
