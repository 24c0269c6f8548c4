''' <summary>
''' The intellisense data: ISINSERTS holds the rows the drop-down lists, HEADMATCH the prefixes
''' that open it. A null column reads as Nothing, or 0 for a number.
''' </summary>
Public Class dtsIS
    Inherits DataSet

    ''' <summary>
    ''' The same two table objects are added to Tables in the constructor and returned by the
    ''' properties, so rows reached either way are the same rows.
    ''' </summary>
    Private ReadOnly mISINSERTS As New ISINSERTSDataTable
    Private ReadOnly mHEADMATCH As New HEADMATCHDataTable

    Public Sub New()
        DataSetName = "dtsIS"
        ' When the data set reads XML, rows go to tables by element name, so these names must stay
        ' ISINSERTS and HEADMATCH for files such as the one the tests write.
        Tables.Add(mISINSERTS)
        Tables.Add(mHEADMATCH)
    End Sub

    Public ReadOnly Property ISINSERTS() As ISINSERTSDataTable
        Get
            Return mISINSERTS
        End Get
    End Property

    Public ReadOnly Property HEADMATCH() As HEADMATCHDataTable
        Get
            Return mHEADMATCH
        End Get
    End Property

    Public Class ISINSERTSDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("ISINSERTS")
            ' Adding a row whose ID is already present throws ConstraintException, so a file with
            ' two rows of ID 1 fails to load.
            Columns.Add("ID", GetType(Integer)).Unique = True
            ' Column order fixes what Rows.Add with a value list fills: (1, "MINE", "alpha",
            ' "alpha", "alpha", "alpha") sets ID, CAT, TEXT, DISPLAYTEXT, FILTERSTRING and
            ' SHORTINSERT, and leaves INITIALINSERT and every later column null.
            For Each lName As String In New String() {ISCOLNAMES.CAT, "TEXT", "DISPLAYTEXT", "FILTERSTRING", "SHORTINSERT", "INITIALINSERT"}
                Columns.Add(lName, GetType(String))
            Next
            Columns.Add("COFFINITIALINSERT", GetType(Integer))
            For Each lName As String In New String() {"QUICKMATCH", "QUICKREPLACE", "INSERTMATCH"}
                Columns.Add(lName, GetType(String))
            Next
        End Sub

        ''' <summary>
        ''' Together with NewRowFromBuilder this makes NewRow, Rows.Add and loading create
        ''' ISINSERTSRow objects, so rows of this table can be cast to that type; without the
        ''' overrides they would be plain DataRow.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(ISINSERTSRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal iBuilder As DataRowBuilder) As DataRow
            Return New ISINSERTSRow(iBuilder)
        End Function
    End Class

    Public Class HEADMATCHDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("HEADMATCH")
            ' Value lists fill PREFIX, CAT, ORDER, INSERTPOINT, INSERTDELOFFSET and
            ' INSERTDELLENGTH in that order: ("##", "MINE", 1) sets ORDER to 1 and leaves the last
            ' three null.
            Columns.Add(ISCOLNAMES.PREFIX, GetType(String))
            Columns.Add(ISCOLNAMES.CAT, GetType(String))
            For Each lName As String In New String() {"ORDER", ISCOLNAMES.INSERTPOINT, "INSERTDELOFFSET", "INSERTDELLENGTH"}
                Columns.Add(lName, GetType(Integer))
            Next
        End Sub

        Protected Overrides Function GetRowType() As Type
            Return GetType(HEADMATCHRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal iBuilder As DataRowBuilder) As DataRow
            Return New HEADMATCHRow(iBuilder)
        End Function
    End Class

    Public Class ISINSERTSRow
        Inherits DataRow

        Friend Sub New(ByVal iBuilder As DataRowBuilder)
            MyBase.New(iBuilder)
        End Sub

        ''' <summary>
        ''' DBNull becomes Nothing here; CStr(Nothing) stays Nothing while CInt(Nothing) is 0, which
        ''' is how the typed properties below turn null cells into those values.
        ''' </summary>
        Private Function Value(ByVal iColumn As String) As Object
            If IsNull(iColumn) Then Return Nothing
            Return Item(iColumn)
        End Function

        Public ReadOnly Property DISPLAYTEXT() As String
            Get
                Return CStr(Value("DISPLAYTEXT"))
            End Get
        End Property

        Public ReadOnly Property FILTERSTRING() As String
            Get
                Return CStr(Value("FILTERSTRING"))
            End Get
        End Property

        Public ReadOnly Property SHORTINSERT() As String
            Get
                Return CStr(Value("SHORTINSERT"))
            End Get
        End Property

        Public ReadOnly Property INITIALINSERT() As String
            Get
                Return CStr(Value("INITIALINSERT"))
            End Get
        End Property

        Public ReadOnly Property COFFINITIALINSERT() As Integer
            Get
                Return CInt(Value("COFFINITIALINSERT"))
            End Get
        End Property

        Public ReadOnly Property QUICKMATCH() As String
            Get
                Return CStr(Value("QUICKMATCH"))
            End Get
        End Property

        ''' <summary>
        ''' FILTERSTRING gives Nothing for null, and in VB Nothing = "" is True, so only this check
        ''' tells a null filter from an empty one.
        ''' </summary>
        Public Function IsFILTERSTRINGNull() As Boolean
            Return IsNull("FILTERSTRING")
        End Function
    End Class

    Public Class HEADMATCHRow
        Inherits DataRow

        Friend Sub New(ByVal iBuilder As DataRowBuilder)
            MyBase.New(iBuilder)
        End Sub

        ''' <summary>
        ''' Unlike ISINSERTSRow, these getters read Item directly, so a null cell makes CStr or CInt
        ''' throw InvalidCastException; call IsINSERTDELOFFSETNull before reading INSERTDELOFFSET.
        ''' </summary>
        Public ReadOnly Property PREFIX() As String
            Get
                Return CStr(Item(ISCOLNAMES.PREFIX))
            End Get
        End Property

        Public ReadOnly Property CAT() As String
            Get
                Return CStr(Item(ISCOLNAMES.CAT))
            End Get
        End Property

        Public ReadOnly Property INSERTDELOFFSET() As Integer
            Get
                Return CInt(Item("INSERTDELOFFSET"))
            End Get
        End Property

        Public ReadOnly Property INSERTDELLENGTH() As Integer
            Get
                Return CInt(Item("INSERTDELLENGTH"))
            End Get
        End Property

        Public Function IsINSERTDELOFFSETNull() As Boolean
            Return IsNull("INSERTDELOFFSET")
        End Function
    End Class
End Class
