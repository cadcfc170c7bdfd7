' Column positions for the pay item list, from pay item code to index.
Namespace EntityManager
Public Enum Columns
    PayItem
    Description
    Unit
    Obsolete
    ValidDate
    ObsoleteDate
    Index
End Enum
End Namespace
