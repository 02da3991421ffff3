' Replacement for the add-in's designer-made typed dataset of the section mapping database
' (mappingsDataSet and its table adapters), written by hand.
Imports System.Data.SQLite

''' <summary>
''' The section mapping tables held in memory: GsRvt_Columns and GsRvt_Framing, each with the
''' columns GSA_Section_Description (primary key), Revit_Family_Type and Revit_Family, all text.
''' The forms bind their mapping grids to these tables by name.
''' </summary>
Public Class mappingsDataSet
    Inherits DataSet

    Private ReadOnly m_columns As DataTable
    Private ReadOnly m_framing As DataTable

    ''' <summary>Creates the data set with both mapping tables empty.</summary>
    Public Sub New()
        DataSetName = "mappingsDataSet"
        m_columns = NewMappingTable("GsRvt_Columns")
        m_framing = NewMappingTable("GsRvt_Framing")
        Tables.Add(m_columns)
        Tables.Add(m_framing)
    End Sub

    ''' <summary>Column section mappings.</summary>
    Public ReadOnly Property GsRvt_Columns As DataTable
        Get
            Return m_columns
        End Get
    End Property

    ''' <summary>Framing (beam and brace) section mappings.</summary>
    Public ReadOnly Property GsRvt_Framing As DataTable
        Get
            Return m_framing
        End Get
    End Property

    Private Shared Function NewMappingTable(ByVal name As String) As DataTable
        Dim table As New DataTable(name)
        Dim desc As DataColumn = table.Columns.Add("GSA_Section_Description", GetType(String))
        table.Columns.Add("Revit_Family_Type", GetType(String))
        table.Columns.Add("Revit_Family", GetType(String))
        table.PrimaryKey = New DataColumn() {desc}
        ' Under Mono a grid whose list turns from empty to filled first moves onto its new-row line
        ' and then shows no rows. So the first row (deleted rows aside) goes in with the table's list
        ' events held back, and before the held-back reset is let out, renaming a column makes bound
        ' lists (a BindingSource and its grid) reread the rows without moving their position.
        Dim firstRow As Boolean = False
        AddHandler table.RowChanging, Sub(sender, e)
                                          firstRow = e.Action = DataRowAction.Add AndAlso Not e.Row.IsNull(0) AndAlso
                                                     table.Rows.Cast(Of DataRow)().All(Function(r) r.RowState = DataRowState.Deleted)
                                          If firstRow Then table.BeginLoadData()
                                      End Sub
        AddHandler table.RowChanged, Sub(sender, e)
                                         If Not firstRow Then Return
                                         firstRow = False
                                         Dim key As String = desc.ColumnName
                                         desc.ColumnName = key & "_"
                                         desc.ColumnName = key
                                         table.EndLoadData()
                                     End Sub
        Return table
    End Function

End Class

Namespace mappingsDataSetTableAdapters

    ''' <summary>
    ''' Reads one mapping table of the SQLite mapping database into a DataTable and writes the
    ''' table's added, changed and deleted rows back. Rows are matched in the database by
    ''' GSA_Section_Description (its value before the edit for changed and deleted rows).
    ''' </summary>
    Public MustInherit Class MappingTableAdapter

        Private ReadOnly m_tableName As String
        Private m_connection As SQLiteConnection
        Private m_clearBeforeFill As Boolean = True

        ''' <summary>Creates the adapter for the named database table.</summary>
        Protected Sub New(ByVal tableName As String)
            m_tableName = tableName
        End Sub

        ''' <summary>Whether Fill empties the table before reading.</summary>
        Public Property ClearBeforeFill As Boolean
            Get
                Return m_clearBeforeFill
            End Get
            Set(ByVal value As Boolean)
                m_clearBeforeFill = value
            End Set
        End Property

        ''' <summary>The database connection; created unset on first use, the caller sets its ConnectionString.</summary>
        Public Property Connection As SQLiteConnection
            Get
                If m_connection Is Nothing Then
                    m_connection = New SQLiteConnection()
                End If
                Return m_connection
            End Get
            Set(ByVal value As SQLiteConnection)
                m_connection = value
            End Set
        End Property

        ''' <summary>
        ''' Reads every row of the database table into table (a row with a description already
        ''' there replaces it); returns the number of rows read.
        ''' </summary>
        Public Function Fill(ByVal table As DataTable) As Integer
            Dim read As New DataTable()
            Using adapter As SQLiteDataAdapter = NewAdapter()
                adapter.Fill(read)
            End Using
            If m_clearBeforeFill Then
                table.Clear()
            End If
            For Each row As DataRow In read.Rows
                table.LoadDataRow(row.ItemArray, True)
            Next
            Return read.Rows.Count
        End Function

        ''' <summary>
        ''' Writes the table's added, changed and deleted rows to the database; returns the number
        ''' of rows written. A row with an empty value (a grid's new row not yet filled in, or a
        ''' row left partly empty) is not written: it is left for a later Update.
        ''' </summary>
        Public Function Update(ByVal table As DataTable) As Integer
            Dim rows As New List(Of DataRow)
            For Each row As DataRow In table.Rows
                If row.RowState <> DataRowState.Deleted AndAlso Enumerable.Range(0, 3).Any(Function(i) String.IsNullOrEmpty(TryCast(row(i), String))) Then
                    Continue For
                End If
                If row.RowState <> DataRowState.Unchanged Then
                    rows.Add(row)
                End If
            Next
            Using adapter As SQLiteDataAdapter = NewAdapter()
                adapter.InsertCommand = NewCommand("INSERT INTO " & m_tableName & " (GSA_Section_Description, Revit_Family_Type, Revit_Family) VALUES (@desc, @type, @family)", True, False)
                adapter.UpdateCommand = NewCommand("UPDATE " & m_tableName & " SET GSA_Section_Description = @desc, Revit_Family_Type = @type, Revit_Family = @family WHERE GSA_Section_Description = @oldDesc", True, True)
                adapter.DeleteCommand = NewCommand("DELETE FROM " & m_tableName & " WHERE GSA_Section_Description = @oldDesc", False, True)
                Return adapter.Update(rows.ToArray())
            End Using
        End Function

        Private Function NewAdapter() As SQLiteDataAdapter
            Dim selectCommand As New SQLiteCommand("SELECT GSA_Section_Description, Revit_Family_Type, Revit_Family FROM " & m_tableName, Connection)
            Return New SQLiteDataAdapter(selectCommand)
        End Function

        ''' <summary>A command whose parameters take the row's current values and/or its original description.</summary>
        Private Function NewCommand(ByVal sql As String, ByVal withValues As Boolean, ByVal withOldKey As Boolean) As SQLiteCommand
            Dim command As New SQLiteCommand(sql, Connection)
            If withValues Then
                command.Parameters.Add(New SQLiteParameter("@desc", DbType.String, "GSA_Section_Description"))
                command.Parameters.Add(New SQLiteParameter("@type", DbType.String, "Revit_Family_Type"))
                command.Parameters.Add(New SQLiteParameter("@family", DbType.String, "Revit_Family"))
            End If
            If withOldKey Then
                command.Parameters.Add(New SQLiteParameter("@oldDesc", DbType.String, "GSA_Section_Description", DataRowVersion.Original))
            End If
            Return command
        End Function

    End Class

    ''' <summary>Reads and writes the GsRvt_Columns table of the mapping database.</summary>
    Public Class GsRvt_ColumnsTableAdapter
        Inherits MappingTableAdapter

        ''' <summary>Creates the adapter; set Connection.ConnectionString before Fill or Update.</summary>
        Public Sub New()
            MyBase.New("GsRvt_Columns")
        End Sub

    End Class

    ''' <summary>Reads and writes the GsRvt_Framing table of the mapping database.</summary>
    Public Class GsRvt_FramingTableAdapter
        Inherits MappingTableAdapter

        ''' <summary>Creates the adapter; set Connection.ConnectionString before Fill or Update.</summary>
        Public Sub New()
            MyBase.New("GsRvt_Framing")
        End Sub

    End Class

End Namespace
