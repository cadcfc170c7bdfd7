' Fixed numeric positions, 0 through 6, for pay item fields, running from PayItem to Index.
Namespace EntityManagerCore
Public Enum Columns
    PayItem = 0
    Description = 1
    Unit = 2
    Obsolete = 3
    ValidDate = 4
    ObsoleteDate = 5
    Index = 6
End Enum
End Namespace
