''' <summary>
''' Builds arrays of Regex objects for two pattern groups: thirteen text-tabber patterns and eleven
''' head-match patterns. Each group comes from subclasses that are constructed without arguments, so
''' each pattern is fixed by its type rather than passed in. Every call creates new instances, and
''' nothing is cached or shared between calls, so a caller that calls repeatedly pays the
''' construction cost each time. Slot i always holds the subclass whose name ends in i, so callers
''' that index by position depend on that numbering.
''' </summary>
Friend Class WADRTFIsRegExLoader
    ''' <summary>
    ''' The declared bound of 12 gives thirteen elements, at indexes 0 through 12.
    ''' </summary>
    Public Shared Function WADTextTabberRE() As System.Text.RegularExpressions.Regex()
        ' The upper bound must match the assignments below: a larger one leaves trailing Nothing
        ' slots, and a smaller one throws IndexOutOfRangeException.
        Dim r(12) As System.Text.RegularExpressions.Regex
        r(0) = New com.sap.bi.et.wad.rtfis.re.WADTextTabberRE0()
        r(1) = New com.sap.bi.et.wad.rtfis.re.WADTextTabberRE1()
        r(2) = New com.sap.bi.et.wad.rtfis.re.WADTextTabberRE2()
        r(3) = New com.sap.bi.et.wad.rtfis.re.WADTextTabberRE3()
        r(4) = New com.sap.bi.et.wad.rtfis.re.WADTextTabberRE4()
        r(5) = New com.sap.bi.et.wad.rtfis.re.WADTextTabberRE5()
        r(6) = New com.sap.bi.et.wad.rtfis.re.WADTextTabberRE6()
        r(7) = New com.sap.bi.et.wad.rtfis.re.WADTextTabberRE7()
        r(8) = New com.sap.bi.et.wad.rtfis.re.WADTextTabberRE8()
        r(9) = New com.sap.bi.et.wad.rtfis.re.WADTextTabberRE9()
        r(10) = New com.sap.bi.et.wad.rtfis.re.WADTextTabberRE10()
        r(11) = New com.sap.bi.et.wad.rtfis.re.WADTextTabberRE11()
        r(12) = New com.sap.bi.et.wad.rtfis.re.WADTextTabberRE12()
        Return r
    End Function

    Public Shared Function WADISHeadMatchRE() As System.Text.RegularExpressions.Regex()
        ' VB array bounds are inclusive, so 10 gives eleven slots, filled by suffixes 0 through
        ' 10.
        Dim r(10) As System.Text.RegularExpressions.Regex
        r(0) = New com.sap.bi.et.wad.rtfis.re.WADISHeadMatchRE0()
        r(1) = New com.sap.bi.et.wad.rtfis.re.WADISHeadMatchRE1()
        r(2) = New com.sap.bi.et.wad.rtfis.re.WADISHeadMatchRE2()
        r(3) = New com.sap.bi.et.wad.rtfis.re.WADISHeadMatchRE3()
        r(4) = New com.sap.bi.et.wad.rtfis.re.WADISHeadMatchRE4()
        r(5) = New com.sap.bi.et.wad.rtfis.re.WADISHeadMatchRE5()
        r(6) = New com.sap.bi.et.wad.rtfis.re.WADISHeadMatchRE6()
        r(7) = New com.sap.bi.et.wad.rtfis.re.WADISHeadMatchRE7()
        r(8) = New com.sap.bi.et.wad.rtfis.re.WADISHeadMatchRE8()
        r(9) = New com.sap.bi.et.wad.rtfis.re.WADISHeadMatchRE9()
        r(10) = New com.sap.bi.et.wad.rtfis.re.WADISHeadMatchRE10()
        Return r
    End Function
End Class ' WADRTFIsRegExLoader
