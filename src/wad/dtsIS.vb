Namespace Global.com.sap.bi.et.wad.RTFIntellisense

    ''' <summary>
    ''' The auto complete data: ISINSERTS (the entries, unique ID) and HEADMATCH (the text before
    ''' the cursor that selects a category).
    ''' </summary>
    Public Class dtsIS
        Inherits DataSet

        ''' <summary>
        ''' Both tables are added here and found again by name in the properties below, so the names
        ''' each table passes to MyBase.New must stay ISINSERTS and HEADMATCH.
        ''' </summary>
        Public Sub New()
            MyBase.New("dtsIS")
            Tables.Add(New ISINSERTSDataTable)
            Tables.Add(New HEADMATCHDataTable)
        End Sub

        Public ReadOnly Property ISINSERTS() As ISINSERTSDataTable
            Get
                ' Tables(name) yields Nothing for a missing table, so this returns Nothing rather
                ' than throwing if the table was removed.
                Return CType(Tables("ISINSERTS"), ISINSERTSDataTable)
            End Get
        End Property

        Public ReadOnly Property HEADMATCH() As HEADMATCHDataTable
            Get
                Return CType(Tables("HEADMATCH"), HEADMATCHDataTable)
            End Get
        End Property

        ''' <summary>Adds the columns named in iSpec (space separated; a trailing # means Integer).</summary>
        Private Shared Sub AddColumns(ByVal iTable As DataTable, ByVal iSpec As String)
            ' Each space-separated word makes one column, in order; for example "ID# HEADSTRING"
            ' gives an Integer column ID followed by a String column HEADSTRING.
            For Each lName As String In iSpec.Split(" "c)
                If lName.EndsWith("#") Then
                    ' TrimEnd drops every trailing #, so the column is named without it.
                    iTable.Columns.Add(lName.TrimEnd("#"c), GetType(Integer))
                Else
                    iTable.Columns.Add(lName, GetType(String))
                End If
            Next
        End Sub

        Public Class ISINSERTSDataTable
            Inherits DataTable

            Public Sub New()
                MyBase.New("ISINSERTS")
                ' The column order here is the order in which AddISINSERTSRow passes its values to
                ' Rows.Add, so adding or moving a column needs the same change there; with ID
                ' unique, adding a row whose ID already exists throws a ConstraintException.
                AddColumns(Me, "CAT DISPLAYTEXT MATCHTEXT KEYTEXT ID# IMAGEINDEX# INITIALINSERT CURSORPOS# TOOLTIP INSERTTEXT MATCHREGEX CONTEXTREGEX")
                Columns("ID").Unique = True
            End Sub

            Public Function AddISINSERTSRow(ByVal CAT As String, ByVal DISPLAYTEXT As String, ByVal MATCHTEXT As String, ByVal KEYTEXT As String, _
                    ByVal ID As Integer, ByVal IMAGEINDEX As Integer, ByVal INITIALINSERT As String, ByVal CURSORPOS As Integer, _
                    ByVal TOOLTIP As String, ByVal INSERTTEXT As String, ByVal MATCHREGEX As String, ByVal CONTEXTREGEX As String) As ISINSERTSRow
                ' Rows.Add builds the row through NewRowFromBuilder below, which is why the cast
                ' to the typed row holds.
                Return CType(Rows.Add(CAT, DISPLAYTEXT, MATCHTEXT, KEYTEXT, ID, IMAGEINDEX, INITIALINSERT, CURSORPOS, TOOLTIP, INSERTTEXT, MATCHREGEX, CONTEXTREGEX), ISINSERTSRow)
            End Function

            ''' <summary>
            ''' Every row this table creates, whether through Rows.Add or NewRow, comes through here
            ''' as an ISINSERTSRow.
            ''' </summary>
            Protected Overrides Function NewRowFromBuilder(ByVal iBuilder As DataRowBuilder) As DataRow
                Return New ISINSERTSRow(iBuilder)
            End Function

            Protected Overrides Function GetRowType() As Type
                Return GetType(ISINSERTSRow)
            End Function
        End Class

        Public Class ISINSERTSRow
            Inherits DataRow

            Friend Sub New(ByVal iBuilder As DataRowBuilder)
                MyBase.New(iBuilder)
            End Sub

            ''' <summary>
            ''' CStr throws on DBNull, so these accessors need a value in their column;
            ''' IsINITIALINSERTNull lets callers test INITIALINSERT before reading it.
            ''' </summary>
            Public ReadOnly Property CAT() As String
                Get
                    Return CStr(Me("CAT"))
                End Get
            End Property

            Public ReadOnly Property DISPLAYTEXT() As String
                Get
                    Return CStr(Me("DISPLAYTEXT"))
                End Get
            End Property

            Public ReadOnly Property INITIALINSERT() As String
                Get
                    Return CStr(Me("INITIALINSERT"))
                End Get
            End Property

            ''' <summary>
            ''' CInt likewise throws when ID is DBNull.
            ''' </summary>
            Public ReadOnly Property ID() As Integer
                Get
                    Return CInt(Me("ID"))
                End Get
            End Property

            Public Function IsINITIALINSERTNull() As Boolean
                Return IsNull("INITIALINSERT")
            End Function
        End Class

        Public Class HEADMATCHDataTable
            Inherits DataTable

            Public Sub New()
                MyBase.New("HEADMATCH")
                ' Same spec format as ISINSERTS and the same order as AddHEADMATCHRow's arguments;
                ' ID has no uniqueness rule here, and in the tests it names an ISINSERTS row.
                AddColumns(Me, "ID# HEADSTRING CAT HEADLENGTH# FLAGS# PRIORITY#")
            End Sub

            Public Function AddHEADMATCHRow(ByVal ID As Integer, ByVal HEADSTRING As String, ByVal CAT As String, _
                    ByVal HEADLENGTH As Integer, ByVal FLAGS As Integer, ByVal PRIORITY As Integer) As HEADMATCHRow
                Return CType(Rows.Add(ID, HEADSTRING, CAT, HEADLENGTH, FLAGS, PRIORITY), HEADMATCHRow)
            End Function

            Protected Overrides Function NewRowFromBuilder(ByVal iBuilder As DataRowBuilder) As DataRow
                Return New HEADMATCHRow(iBuilder)
            End Function

            Protected Overrides Function GetRowType() As Type
                Return GetType(HEADMATCHRow)
            End Function
        End Class

        ''' <summary>
        ''' No typed accessors: callers read HEADMATCH columns through the DataRow indexer.
        ''' </summary>
        Public Class HEADMATCHRow
            Inherits DataRow

            Friend Sub New(ByVal iBuilder As DataRowBuilder)
                MyBase.New(iBuilder)
            End Sub
        End Class

    End Class

End Namespace
