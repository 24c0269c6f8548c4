' The HEADMATCH rows of dtsIS.xml in compiled form: class i has the pattern that
' WADISDropDown.GenerateRCIArr gives for row i of that file, in table order.
Namespace Global.com.sap.bi.et.wad.rtfis.re
    ''' <summary>
    ''' Every pattern ends in [a-zA-Z0-9_]+, so it matches only once at least one such character
    ''' follows the fixed part: a bare &lt;bi:item name=" does not match, while &lt;bi:item name="a
    ''' does. The fixed parts are case-sensitive, so &lt;BI:item name="a does not match.
    ''' </summary>
    Public Class WADISHeadMatchRE0
        Inherits System.Text.RegularExpressions.Regex

        Public Sub New()
            MyBase.New("<bi:item name=""[a-zA-Z0-9_]+")
        End Sub
    End Class

    Public Class WADISHeadMatchRE1
        Inherits System.Text.RegularExpressions.Regex

        Public Sub New()
            MyBase.New("<bi:param name=""[a-zA-Z0-9_]+")
        End Sub
    End Class

    Public Class WADISHeadMatchRE2
        Inherits System.Text.RegularExpressions.Regex

        Public Sub New()
            MyBase.New("value=""[a-zA-Z0-9_]+")
        End Sub
    End Class

    Public Class WADISHeadMatchRE3
        Inherits System.Text.RegularExpressions.Regex

        Public Sub New()
            MyBase.New("type=""[a-zA-Z0-9_]+")
        End Sub
    End Class

    Public Class WADISHeadMatchRE4
        Inherits System.Text.RegularExpressions.Regex

        Public Sub New()
            MyBase.New("style=""[a-zA-Z0-9_]+")
        End Sub
    End Class

    Public Class WADISHeadMatchRE5
        Inherits System.Text.RegularExpressions.Regex

        Public Sub New()
            ' One space after the semicolon is required, so "; color" matches and ";color" does
            ' not.
            MyBase.New("; [a-zA-Z0-9_]+")
        End Sub
    End Class

    Public Class WADISHeadMatchRE6
        Inherits System.Text.RegularExpressions.Regex

        Public Sub New()
            ' Overlaps the patterns before it: in <bi:item name="a this one matches <bi:item.
            MyBase.New("<bi:[a-zA-Z0-9_]+")
        End Sub
    End Class

    Public Class WADISHeadMatchRE7
        Inherits System.Text.RegularExpressions.Regex

        Public Sub New()
            MyBase.New("</[a-zA-Z0-9_]+")
        End Sub
    End Class

    Public Class WADISHeadMatchRE8
        Inherits System.Text.RegularExpressions.Regex

        Public Sub New()
            MyBase.New("@@[a-zA-Z0-9_]+")
        End Sub
    End Class

    Public Class WADISHeadMatchRE9
        Inherits System.Text.RegularExpressions.Regex

        Public Sub New()
            ' The colon is outside the character class, so in <bi:item this matches only <bi.
            MyBase.New("<[a-zA-Z0-9_]+")
        End Sub
    End Class

    Public Class WADISHeadMatchRE10
        Inherits System.Text.RegularExpressions.Regex

        Public Sub New()
            ' Like the others it is unanchored, so it also matches inside <bi:param name="a, where
            ' WADISHeadMatchRE1 matches too.
            MyBase.New("name=""[a-zA-Z0-9_]+")
        End Sub
    End Class
End Namespace
