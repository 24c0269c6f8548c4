' The field formats Tab jumps between: class k matches a tag with its first k + 1
' attribute values, each value a capture group, so the field each class finds next starts
' at or after the one the class before it finds.
Namespace Global.com.sap.bi.et.wad.rtfis.re
    Friend Module WADTextTabberPattern
        ''' <summary>
        ''' Builds the tag name followed by iFieldCount attributes of the form name="value", each
        ''' value captured in order; for 2 and &lt;bi:param name="A" value="B"&gt;, group 1 is A and
        ''' group 2 is B. A value in single quotes or without quotes stops the match, an empty value
        ''' "" gives an empty group, and a count of 0 leaves only the tag name; a negative count
        ''' makes Enumerable.Repeat throw.
        ''' </summary>
        Friend Function TagFields(ByVal iFieldCount As Integer) As String
            ' Whitespace is required before each attribute and allowed around =; attribute names
            ' may hold colons and hyphens. Nothing requires the closing >, so a tag with more
            ' attributes than the count still matches on its first ones.
            Return "<[\w:]+" & String.Concat(System.Linq.Enumerable.Repeat("\s+[\w:-]+\s*=\s*""([^""]*)""", iFieldCount))
        End Function
    End Module

    Public Class WADTextTabberRE0
        Inherits System.Text.RegularExpressions.Regex

        Public Sub New()
            ' Class k asks for k + 1 values, so this first class needs one attribute.
            MyBase.New(TagFields(1))
        End Sub
    End Class

    Public Class WADTextTabberRE1
        Inherits System.Text.RegularExpressions.Regex

        Public Sub New()
            MyBase.New(TagFields(2))
        End Sub
    End Class

    Public Class WADTextTabberRE2
        Inherits System.Text.RegularExpressions.Regex

        Public Sub New()
            MyBase.New(TagFields(3))
        End Sub
    End Class

    Public Class WADTextTabberRE3
        Inherits System.Text.RegularExpressions.Regex

        Public Sub New()
            MyBase.New(TagFields(4))
        End Sub
    End Class

    Public Class WADTextTabberRE4
        Inherits System.Text.RegularExpressions.Regex

        Public Sub New()
            MyBase.New(TagFields(5))
        End Sub
    End Class

    Public Class WADTextTabberRE5
        Inherits System.Text.RegularExpressions.Regex

        Public Sub New()
            MyBase.New(TagFields(6))
        End Sub
    End Class

    Public Class WADTextTabberRE6
        Inherits System.Text.RegularExpressions.Regex

        Public Sub New()
            MyBase.New(TagFields(7))
        End Sub
    End Class

    Public Class WADTextTabberRE7
        Inherits System.Text.RegularExpressions.Regex

        Public Sub New()
            MyBase.New(TagFields(8))
        End Sub
    End Class

    Public Class WADTextTabberRE8
        Inherits System.Text.RegularExpressions.Regex

        Public Sub New()
            MyBase.New(TagFields(9))
        End Sub
    End Class

    Public Class WADTextTabberRE9
        Inherits System.Text.RegularExpressions.Regex

        Public Sub New()
            MyBase.New(TagFields(10))
        End Sub
    End Class

    Public Class WADTextTabberRE10
        Inherits System.Text.RegularExpressions.Regex

        Public Sub New()
            MyBase.New(TagFields(11))
        End Sub
    End Class

    Public Class WADTextTabberRE11
        Inherits System.Text.RegularExpressions.Regex

        Public Sub New()
            MyBase.New(TagFields(12))
        End Sub
    End Class

    Public Class WADTextTabberRE12
        Inherits System.Text.RegularExpressions.Regex

        Public Sub New()
            ' The last class stops at 13 values; in a tag with more, it matches the first 13.
            MyBase.New(TagFields(13))
        End Sub
    End Class
End Namespace
