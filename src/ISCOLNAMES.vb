''' <summary>
''' Holds three public string constants, each valued exactly as its own name.
''' </summary>
Public Class ISCOLNAMES
    Public Const PREFIX As String = "PREFIX"
    Public Const INSERTPOINT As String = "INSERTPOINT"
    Public Const CAT As String = "CAT"
End Class ' ISCOLNAMES
