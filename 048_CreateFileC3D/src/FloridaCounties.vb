' Builds a table of Florida counties, giving each name in countyList a group number string, one of
' three projection code strings and an integer county number, and stores them as County objects
' keyed by name. The constructor fills the two mirror dictionaries first, because the county loop
' reads CountyNumberList to find each integer number. Callers then look up counties by name
' through Counties, or names by number through NumberCountyList. Every key uses the exact casing
' in the lists, so all lookups are case-sensitive.
Imports CreateFile_C3D.County
Public Class FloridaCounties
    ''' <summary>
    ''' Stays Nothing until the constructor's loop finishes and assigns it, and is keyed by the
    ''' spelling used in countyList.
    ''' </summary>
    Public Counties As Dictionary(Of String, County)
    ''' <summary>
    ''' Name-to-number and number-to-name maps that must stay exact mirrors of each other, since the
    ''' constructor uses one and GetCountyNameByNumber uses the other.
    ''' </summary>
    Public CountyNumberList As New Dictionary(Of String, Integer)
    Public NumberCountyList As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Each name must be unique, because cntyTable.Add throws on a duplicate key, and its lowercase
    ''' form must match one of the Case lists in the constructor.
    ''' </summary>
    Private countyList() As String = {"Charlotte", "Citrus", "Collier", "DeSoto", "Glades", "Hardee", "Hendry", "Hernando", "Highlands", _
        "Hillsborough", "Lake", "Lee", "Manatee", "Pasco", "Pinellas", "Polk", "Sarasota", "Sumter", "Alachua", "Baker", "Bradford", "Columbia", _
        "Dixie", "Gilchrist", "Hamilton", "Lafayette", "Levy", "Madison", "Marion", "Suwannee", "Taylor", "Union", "Bay", "Calhoun", "Escambia", _
        "Franklin", "Gadsden", "Gulf", "Holmes", "Jackson", "Jefferson", "Leon", "Liberty", "Okaloosa", "Santa Rosa", "Wakulla", "Walton", "Washington", _
        "Brevard", "Clay", "Duval", "Flagler", "Nassau", "Orange", "Putnam", "Seminole", "St. Johns", "Volusia", "Indian River", "Broward", "Miami-Dade", "Martin", _
        "Monroe", "Okeechobee", "Osceola", "Palm Beach", "St. Lucie"}

    Public Sub New()
        Dim cctFL As String = "FL83-EF" 'central calsses
        Dim wctFL As String = "FL83-WF" 'west counties in Florida
        Dim nctFL As String = "FL83-NF" 'north counties in Florida
        ' Declared outside the loop, so a county matching no Case would keep the group number and
        ' projection code of the county before it.
        Dim projCode As String = ""
        Dim countyNumber As String = ""
        Dim tempCountyNumber As Integer = -1 'countyNumber stored as an integer
        Dim cntyTable As New Dictionary(Of String, County)
        ' Must run before the loop, which reads CountyNumberList for every county.
        BuildCountyNumberList(Me.CountyNumberList)
        BuildNumberCountyList(Me.NumberCountyList)

        For Each County As String In countyList
            ' Matching on the lowercased name makes grouping ignore casing, but the lookup and key
            ' below still use the original spelling.
            Select Case County.ToLower
                Case "polk", "manatee", "hardee", "desoto", "sarasota", "charlotte", "lee", "highlands", "okeechobee", "glades", "hendry", "collier"
                    'South and Central Counties
                    countyNumber = "1"
                    ' Splits group 1 between two projection codes: "Collier" gets cctFL and "Lee"
                    ' gets wctFL, yet both get group number "1".
                    Select Case County.ToLower
                        Case "highlands", "okeechobee", "glades", "hendry", "collier"
                            projCode = cctFL
                        Case "polk", "manatee", "hardee", "desoto", "sarasota", "charlotte", "lee"
                            projCode = wctFL
                    End Select
                Case "taylor", "madison", "hamilton", "suwannee", "lafayette", "dixie", "baker", "columbia", "union", "bradford", "gilchrist", "alachua",
                     "levy", "nassau", "duval", "clay", "st. johns", "putnam"
                    'North Central Counties
                    countyNumber = "2"
                    ' The inner Select has one Case that repeats the outer list, so every group 2
                    ' county gets nctFL.
                    Select Case County.ToLower
                        Case "taylor", "madison", "hamilton", "suwannee", "lafayette", "dixie", "baker", "columbia", "union", "bradford", _
                             "gilchrist", "alachua", "levy", "nassau", "duval", "clay", "st. johns", "putnam"
                            projCode = nctFL
                    End Select
                Case "escambia", "santa rosa", "okaloosa", "walton", "holmes", "washington", "bay", "jackson", "calhoun", "gulf", "gadsden", "liberty", "franklin", "leon", "jefferson", "wakulla"
                    'Panhandle counties
                    countyNumber = "3"
                    projCode = nctFL
                Case "indian river", "st. lucie", "martin", "palm beach", "broward"
                    'East and West Counties in Treasure Coast
                    countyNumber = "4"
                    projCode = cctFL
                Case "marion", "sumter", "lake", "flagler", "volusia", "seminole", "orange", "osceola", "brevard"
                    'Other East Central counties
                    countyNumber = "5"
                    ' Marion and Sumter share group "5" with the other counties here but get wctFL
                    ' instead of cctFL.
                    Select Case County.ToLower
                        Case "lake", "flagler", "volusia", "seminole", "orange", "osceola", "brevard"
                            projCode = cctFL
                        Case "marion", "sumter"
                            projCode = wctFL
                    End Select
                Case "miami-dade", "monroe"
                    'Keys
                    countyNumber = "6"
                    projCode = cctFL
                Case "citrus", "hernando", "pasco", "pinellas", "hillsborough"
                    'Outliers Tampa Bay
                    countyNumber = "7"
                    projCode = wctFL
            End Select
            ' If the name is missing from CountyNumberList, TryGetValue writes the Integer default
            ' 0, replacing this -1.
            tempCountyNumber = -1
            'gets the county number as an integer for the County object
            CountyNumberList.TryGetValue(County, tempCountyNumber)
            ' Example: "Marion" lowercases to "marion", falls in group "5" with wctFL "FL83-WF",
            ' and CountyNumberList gives 36, producing County("Marion", "5", "FL83-WF", 36).
            Dim tempCounty As New County(County, countyNumber, projCode, tempCountyNumber)
            cntyTable.Add(County, tempCounty)
        Next
        Me.Counties = cntyTable
    End Sub

    ''' <summary>
    ''' The placeholder County is overwritten by TryGetValue, so an unknown or differently cased
    ''' name such as "polk" returns Nothing rather than the empty County.
    ''' </summary>
    Public Function GetCountyObjectByName(strName As String) As County
        Dim ctyObj As County = New County("", "", "", -1)
        Me.Counties.TryGetValue(strName, ctyObj)
        Return ctyObj
    End Function

    ''' <summary>
    ''' Accepts a number as text: "16" is converted to 16 and passed to the Integer overload, giving
    ''' "Polk", while text that IsNumeric rejects returns an empty string.
    ''' </summary>
    Public Function GetCountyNameByNumber(ByVal strNumber As String) As String
        If IsNumeric(strNumber) = True Then
            Return GetCountyNameByNumber(Convert.ToInt32(strNumber))
        End If

        Return ""
    End Function

    ''' <summary>
    ''' A number with no entry returns Nothing, because TryGetValue replaces the empty string with
    ''' the String default.
    ''' </summary>
    Public Function GetCountyNameByNumber(ByVal intNumber As Integer) As String
        Dim strName As String = ""
        Me.NumberCountyList.TryGetValue(intNumber, strName)
        Return strName
    End Function

    ''' <summary>
    ''' The numbers are not contiguous: 19 to 25, 40 to 45, 62 to 69 and 80 to 85 are unused, so
    ''' callers cannot assume every value in range maps to a name. Add throws if a number repeats.
    ''' </summary>
    Private Sub BuildNumberCountyList(ByRef ctyNumList As Dictionary(Of Integer, String))
        ctyNumList.Add(1, "Charlotte")
        ctyNumList.Add(2, "Citrus")
        ctyNumList.Add(3, "Collier")
        ctyNumList.Add(4, "DeSoto")
        ctyNumList.Add(5, "Glades")
        ctyNumList.Add(6, "Hardee")
        ctyNumList.Add(7, "Hendry")
        ctyNumList.Add(8, "Hernando")
        ctyNumList.Add(9, "Highlands")
        ctyNumList.Add(10, "Hillsborough")
        ctyNumList.Add(11, "Lake")
        ctyNumList.Add(12, "Lee")
        ctyNumList.Add(13, "Manatee")
        ctyNumList.Add(14, "Pasco")
        ctyNumList.Add(15, "Pinellas")
        ctyNumList.Add(16, "Polk")
        ctyNumList.Add(17, "Sarasota")
        ctyNumList.Add(18, "Sumter")
        ctyNumList.Add(26, "Alachua")
        ctyNumList.Add(27, "Baker")
        ctyNumList.Add(28, "Bradford")
        ctyNumList.Add(29, "Columbia")
        ctyNumList.Add(30, "Dixie")
        ctyNumList.Add(31, "Gilchrist")
        ctyNumList.Add(32, "Hamilton")
        ctyNumList.Add(33, "Lafayette")
        ctyNumList.Add(34, "Levy")
        ctyNumList.Add(35, "Madison")
        ctyNumList.Add(36, "Marion")
        ctyNumList.Add(37, "Suwannee")
        ctyNumList.Add(38, "Taylor")
        ctyNumList.Add(39, "Union")
        ctyNumList.Add(46, "Bay")
        ctyNumList.Add(47, "Calhoun")
        ctyNumList.Add(48, "Escambia")
        ctyNumList.Add(49, "Franklin")
        ctyNumList.Add(50, "Gadsden")
        ctyNumList.Add(51, "Gulf")
        ctyNumList.Add(52, "Holmes")
        ctyNumList.Add(53, "Jackson")
        ctyNumList.Add(54, "Jefferson")
        ctyNumList.Add(55, "Leon")
        ctyNumList.Add(56, "Liberty")
        ctyNumList.Add(57, "Okaloosa")
        ctyNumList.Add(58, "Santa Rosa")
        ctyNumList.Add(59, "Wakulla")
        ctyNumList.Add(60, "Walton")
        ctyNumList.Add(61, "Washington")
        ctyNumList.Add(70, "Brevard")
        ctyNumList.Add(71, "Clay")
        ctyNumList.Add(72, "Duval")
        ctyNumList.Add(73, "Flagler")
        ctyNumList.Add(74, "Nassau")
        ctyNumList.Add(75, "Orange")
        ctyNumList.Add(76, "Putnam")
        ctyNumList.Add(77, "Seminole")
        ctyNumList.Add(78, "St. Johns")
        ctyNumList.Add(79, "Volusia")
        ' Indian River is added with 88 ahead of Broward's 86, so insertion order here does not
        ' follow numeric order.
        ctyNumList.Add(88, "Indian River")
        ctyNumList.Add(86, "Broward")
        ctyNumList.Add(87, "Miami-Dade")
        ctyNumList.Add(89, "Martin")
        ctyNumList.Add(90, "Monroe")
        ctyNumList.Add(91, "Okeechobee")
        ctyNumList.Add(92, "Osceola")
        ctyNumList.Add(93, "Palm Beach")
        ctyNumList.Add(94, "St. Lucie")

    End Sub

    ''' <summary>
    ''' Must hold the same pairs as BuildNumberCountyList reversed, and each name must match the
    ''' spelling in countyList exactly, or the constructor's TryGetValue misses and the County gets
    ''' 0.
    ''' </summary>
    Private Sub BuildCountyNumberList(ByRef ctyNumList As Dictionary(Of String, Integer))
        ctyNumList.Add("Charlotte", 1)
        ctyNumList.Add("Citrus", 2)
        ctyNumList.Add("Collier", 3)
        ctyNumList.Add("DeSoto", 4)
        ctyNumList.Add("Glades", 5)
        ctyNumList.Add("Hardee", 6)
        ctyNumList.Add("Hendry", 7)
        ctyNumList.Add("Hernando", 8)
        ctyNumList.Add("Highlands", 9)
        ctyNumList.Add("Hillsborough", 10)
        ctyNumList.Add("Lake", 11)
        ctyNumList.Add("Lee", 12)
        ctyNumList.Add("Manatee", 13)
        ctyNumList.Add("Pasco", 14)
        ctyNumList.Add("Pinellas", 15)
        ctyNumList.Add("Polk", 16)
        ctyNumList.Add("Sarasota", 17)
        ctyNumList.Add("Sumter", 18)
        ctyNumList.Add("Alachua", 26)
        ctyNumList.Add("Baker", 27)
        ctyNumList.Add("Bradford", 28)
        ctyNumList.Add("Columbia", 29)
        ctyNumList.Add("Dixie", 30)
        ctyNumList.Add("Gilchrist", 31)
        ctyNumList.Add("Hamilton", 32)
        ctyNumList.Add("Lafayette", 33)
        ctyNumList.Add("Levy", 34)
        ctyNumList.Add("Madison", 35)
        ctyNumList.Add("Marion", 36)
        ctyNumList.Add("Suwannee", 37)
        ctyNumList.Add("Taylor", 38)
        ctyNumList.Add("Union", 39)
        ctyNumList.Add("Bay", 46)
        ctyNumList.Add("Calhoun", 47)
        ctyNumList.Add("Escambia", 48)
        ctyNumList.Add("Franklin", 49)
        ctyNumList.Add("Gadsden", 50)
        ctyNumList.Add("Gulf", 51)
        ctyNumList.Add("Holmes", 52)
        ctyNumList.Add("Jackson", 53)
        ctyNumList.Add("Jefferson", 54)
        ctyNumList.Add("Leon", 55)
        ctyNumList.Add("Liberty", 56)
        ctyNumList.Add("Okaloosa", 57)
        ctyNumList.Add("Santa Rosa", 58)
        ctyNumList.Add("Wakulla", 59)
        ctyNumList.Add("Walton", 60)
        ctyNumList.Add("Washington", 61)
        ctyNumList.Add("Brevard", 70)
        ctyNumList.Add("Clay", 71)
        ctyNumList.Add("Duval", 72)
        ctyNumList.Add("Flagler", 73)
        ctyNumList.Add("Nassau", 74)
        ctyNumList.Add("Orange", 75)
        ctyNumList.Add("Putnam", 76)
        ctyNumList.Add("Seminole", 77)
        ctyNumList.Add("St. Johns", 78)
        ctyNumList.Add("Volusia", 79)
        ' Same pairs as the number-to-name list, including Indian River's 88 coming before
        ' Broward's 86, so the two lists line up when compared one line at a time.
        ctyNumList.Add("Indian River", 88)
        ctyNumList.Add("Broward", 86)
        ctyNumList.Add("Miami-Dade", 87)
        ctyNumList.Add("Martin", 89)
        ctyNumList.Add("Monroe", 90)
        ctyNumList.Add("Okeechobee", 91)
        ctyNumList.Add("Osceola", 92)
        ctyNumList.Add("Palm Beach", 93)
        ctyNumList.Add("St. Lucie", 94)

    End Sub
End Class
