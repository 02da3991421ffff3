Imports System.Data
Imports System.Data.SQLite
Imports System.Reflection
Imports System.Threading
Imports Autodesk.Revit.UI

''' <summary>
''' Editing the section mapping tables in the export dialog, run from the host start with its
''' dialogs answered. The mapping database is shared by all tests: each sets the rows it needs.
''' </summary>
Public Class MappingJobTests

    Private Const Dialog As String = "Export to Pellenex GSA"

    ''' <summary>Replaces the rows of a mapping table; each row is "description|type|family".</summary>
    Private Shared Sub Seed(ByVal table As String, ParamArray rows As String())
        Using cn As New SQLiteConnection("Data Source=" & New Pellenex.Gsa.DotNetHelpers.GsaComUtil().MappingPath)
            cn.Open()
            Using cmd As New SQLiteCommand("DELETE FROM " & table, cn)
                cmd.ExecuteNonQuery()
            End Using
            For Each r As String In rows
                Dim v As String() = r.Split("|"c)
                Using cmd As New SQLiteCommand("INSERT INTO " & table & " VALUES (@desc, @type, @family)", cn)
                    cmd.Parameters.AddWithValue("@desc", v(0))
                    cmd.Parameters.AddWithValue("@type", v(1))
                    cmd.Parameters.AddWithValue("@family", v(2))
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>The rows of a mapping table sorted by description, as "description|type|family;…".</summary>
    Private Shared Function Rows(ByVal table As String) As String
        Dim found As New List(Of String)
        Using cn As New SQLiteConnection("Data Source=" & New Pellenex.Gsa.DotNetHelpers.GsaComUtil().MappingPath)
            cn.Open()
            Using cmd As New SQLiteCommand("SELECT GSA_Section_Description, Revit_Family_Type, Revit_Family FROM " & table & " ORDER BY 1", cn)
                Using rd As SQLiteDataReader = cmd.ExecuteReader()
                    While rd.Read()
                        found.Add(Convert.ToString(rd(0)) & "|" & Convert.ToString(rd(1)) & "|" & Convert.ToString(rd(2)))
                    End While
                End Using
            End Using
        End Using
        Return String.Join(";", found)
    End Function

    ''' <summary>The table the grid shows (bound through its binding source, or directly after a paste or import).</summary>
    Private Shared Function Table(ByVal f As Form, ByVal grid As String) As DataTable
        Dim source As Object = HostScript.Find(Of DataGridView)(f, grid).DataSource
        Return If(TypeOf source Is DataTable, CType(source, DataTable), CType(CType(source, BindingSource).List, DataView).Table)
    End Function

    ''' <summary>A key press on the grid, as the keyboard gives it.</summary>
    Private Shared Sub Key(ByVal f As Form, ByVal grid As String, ByVal keys As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).
            Invoke(HostScript.Find(Of DataGridView)(f, grid), New Object() {New KeyEventArgs(keys)})
    End Sub

    ''' <summary>
    ''' Mono's grid shows none of the rows filled in after it was bound (Windows shows them): bind
    ''' it again so that its rows are the table's, as a user sees them.
    ''' </summary>
    Private Shared Sub ShowRows(ByVal f As Form, ByVal grid As String)
        Dim g As DataGridView = HostScript.Find(Of DataGridView)(f, grid)
        Dim source As Object = g.DataSource
        g.DataSource = Nothing
        g.DataSource = source
    End Sub

    ''' <summary>Clicks the button with the text once the current step is done (it may open a dialog).</summary>
    Public Shared Sub Click(ByVal f As Form, ByVal text As String)
        Dim b As Button = AllButtons(f).First(Function(o) o.Text = text OrElse o.Name = text)
        f.BeginInvoke(Sub() b.PerformClick())
    End Sub

    Private Shared Function AllButtons(ByVal c As Control) As IEnumerable(Of Button)
        Return c.Controls.OfType(Of Button)().Concat(c.Controls.Cast(Of Control)().SelectMany(Function(o) AllButtons(o)))
    End Function

    ''' <summary>Answers a file dialog with the path.</summary>
    Public Shared Sub FileName(ByVal f As Form, ByVal path As String, ByVal button As String)
        f.Controls.OfType(Of ComboBox)().First(Function(o) o.GetType() Is GetType(ComboBox) AndAlso o.DropDownStyle <> ComboBoxStyle.DropDownList).Text = path
        Click(f, button)
    End Sub

    ''' <summary>Lets the background save of a paste or CSV import finish: the dialog enables OK again then.</summary>
    Private Shared Sub WaitForSave(ByVal f As Form)
        HostScript.WaitUntilEnabled(f, "okButton")
    End Sub

    ''' <summary>
    ''' Pastes into the grid as Ctrl+V does and returns what went wrong while the paste was saved:
    ''' the grid or its import button open to the user, or the table the grid shows changed from
    ''' another thread than the dialog's ("" when nothing did).
    ''' </summary>
    Private Shared Function Paste(ByVal f As Form, ByVal grid As String, ByVal button As String) As String
        Dim wrong As String = ""
        Dim ui As Thread = Thread.CurrentThread
        Dim view As DataView = Table(f, grid).DefaultView
        Dim changed As System.ComponentModel.ListChangedEventHandler = Sub(s, e)
                                                                           If Thread.CurrentThread IsNot ui Then wrong &= "changed off the dialog's thread; "
                                                                       End Sub
        AddHandler view.ListChanged, changed
        Key(f, grid, Keys.Control Or Keys.V)
        If HostScript.Find(Of DataGridView)(f, grid).Enabled OrElse HostScript.Find(Of Button)(f, button).Enabled Then wrong &= "open while saved; "
        WaitForSave(f)
        RemoveHandler view.ListChanged, changed
        Return wrong
    End Function

    ''' <summary>Opens the export dialog, edits the tables with the action, and leaves with Cancel.</summary>
    Private Shared Sub Edit(ByVal model As String, ByVal action As Action(Of Form))
        Dim res As Result = New HostScript().
            Answer(Dialog, Sub(f)
                               action(f)
                               WaitForSave(f)
                               HostScript.Find(Of Button)(f, "quitButton").PerformClick()
                           End Sub).
            Run("ExportToGsa", model)
        Assert.Equal(Result.Succeeded, res)
    End Sub

    ''' <summary>Imports the CSV file into the framing table with the dialog's Import button, after the action.</summary>
    Private Shared Function ImportFraming(ByVal script As HostScript, ByVal csv As String, ByVal before As Action(Of Form)) As HostScript
        Return script.
            Answer(Dialog, Sub(f)
                               before(f)
                               Click(f, "btnCsv_framing")
                           End Sub).
            Answer("Warning", Sub(f) Click(f, "OK")).
            Answer("Open File Dialog", Sub(f) FileName(f, csv, "Open"))
    End Function

    <Fact>
    Public Sub PastedRowsReachTheDatabaseShowAgainAndMapTheExport()
        Seed("GsRvt_Framing")
        Dim model As String = ExportJobTests.CopyModel()
        Dim wrong As String = Nothing
        Edit(model, Sub(f)
                        Clipboard.SetText("CAT UB UB305x165x54" & vbTab & "UB305x165x40" & vbTab & "UB" & vbLf &
                                          "CAT CHS CHS168.3x10" & vbTab & "CHS168x8" & vbTab & "CHS" & vbLf)
                        wrong = Paste(f, "grdFraming", "btnCsv_framing")
                    End Sub)
        Assert.Equal("", wrong)
        Assert.Equal("CAT CHS CHS168.3x10|CHS168x8|CHS;CAT UB UB305x165x54|UB305x165x40|UB", Rows("GsRvt_Framing"))

        ' Opened again, the dialog holds the rows, and the export ("Mapping Database" first) uses them.
        Dim shown As Integer = 0
        Dim gwb As String() = ExportJobTests.Export(model, Sub(f) shown = Table(f, "grdFraming").Rows.Count)
        Assert.Equal(2, shown)
        Dim descs As List(Of String) = gwb.Where(Function(l) l.StartsWith("PROP_SEC,")).Select(Function(l) l.Split(","c)(4)).ToList()
        Assert.Contains("CAT UB UB305x165x54", descs)
        Assert.Contains("CAT CHS CHS168.3x10", descs)
    End Sub

    <Fact>
    Public Sub PastedWindowsLinesLeaveNoCarriageReturnInTheFamily()
        Seed("GsRvt_Columns")
        Dim wrong As String = Nothing
        Edit(ExportJobTests.CopyModel(), Sub(f)
                                             Clipboard.SetText("C1" & vbTab & "300x500" & vbTab & "Concrete-Rectangular-Column" & vbCrLf &
                                                               "C2" & vbTab & "300x500" & vbTab & "Concrete-Rectangular-Column" & vbCrLf)
                                             wrong = Paste(f, "grdColumn", "btnCsv_column")
                                         End Sub)
        Assert.Equal("", wrong)
        Assert.Equal("C1|300x500|Concrete-Rectangular-Column;C2|300x500|Concrete-Rectangular-Column", Rows("GsRvt_Columns"))
    End Sub

    <Fact>
    Public Sub DeleteInASortedGridRemovesTheSelectedRow()
        Seed("GsRvt_Framing", "A|ta|fa", "B|tb|fb", "C|tc|fc")
        Edit(ExportJobTests.CopyModel(), Sub(f)
                                             ShowRows(f, "grdFraming")
                                             Dim g As DataGridView = HostScript.Find(Of DataGridView)(f, "grdFraming")
                                             g.Sort(g.Columns(0), System.ComponentModel.ListSortDirection.Descending)
                                             g.CurrentCell = g.Rows(0).Cells(0)
                                             Key(f, "grdFraming", Keys.Delete)
                                         End Sub)
        Assert.Equal("A|ta|fa;B|tb|fb", Rows("GsRvt_Framing"))
    End Sub

    <Fact>
    Public Sub ExportedCsvImportsBackAndCsvInAnotherColumnOrderUpdatesRows()
        Seed("GsRvt_Framing", "A|ta|fa", "B, 1|tb|fb", "C|tc|fc")
        Dim model As String = ExportJobTests.CopyModel()
        Dim csv As String = Path.Combine(Path.GetDirectoryName(model), "framing.csv")
        Dim res As Result = New HostScript().
            Answer(Dialog, Sub(f)
                               ShowRows(f, "grdFraming")
                               Click(f, "btnExport")
                           End Sub).
            Answer("Save file", Sub(f) FileName(f, csv, "Save")).
            Answer(Dialog, Sub(f) HostScript.Find(Of Button)(f, "quitButton").PerformClick()).
            Run("ExportToGsa", model)

        Seed("GsRvt_Framing")
        Dim reordered As String = Path.Combine(Path.GetDirectoryName(model), "reordered.csv")
        File.WriteAllText(reordered, "Revit_Family,Revit_Family_Type,GSA_Section_Description" & vbLf & "fz,tz,A" & vbLf & "fd,td,D" & vbLf)
        Dim imported As String = ""
        Dim script As New HostScript()
        ImportFraming(script, csv, Sub(f)
                                   End Sub)
        ImportFraming(script, reordered, Sub(f)
                                             WaitForSave(f)
                                             imported = Rows("GsRvt_Framing")
                                         End Sub)
        res = script.Answer(Dialog, Sub(f)
                                        WaitForSave(f)
                                        HostScript.Find(Of Button)(f, "quitButton").PerformClick()
                                    End Sub).
            Run("ExportToGsa", model)
        Assert.Equal("A|ta|fa;B, 1|tb|fb;C|tc|fc", imported)
        Assert.Equal("A|tz|fz;B, 1|tb|fb;C|tc|fc;D|td|fd", Rows("GsRvt_Framing"))
    End Sub

    ''' <summary>Types the values into the grid's new row, a cell after another, and ends the row with Return.</summary>
    Private Shared Sub TypeRow(ByVal f As Form, ByVal grid As String, ParamArray values As String())
        Dim g As DataGridView = HostScript.Find(Of DataGridView)(f, grid)
        Dim row As Integer = g.NewRowIndex
        For i As Integer = 0 To values.Length - 1
            g.CurrentCell = g.Rows(row).Cells(i)
            g.BeginEdit(True)
            g.EditingControl.Text = values(i)
        Next
        Key(f, grid, Keys.Return)
    End Sub

    <Fact>
    Public Sub TypedRowIsWrittenAndAPartlyEmptyOneIsNot()
        Seed("GsRvt_Columns", "A|ta|fa")
        Dim model As String = ExportJobTests.CopyModel()
        Edit(model, Sub(f)
                        ' A row typed, ended with Return and left with a click on another row.
                        ShowRows(f, "grdColumn")
                        TypeRow(f, "grdColumn", "Q", "tq", "fq")
                        Dim g As DataGridView = HostScript.Find(Of DataGridView)(f, "grdColumn")
                        g.CurrentCell = g.Rows(0).Cells(0)
                        ' The grid commits a typed row to the table as it leaves it (under Mono it raises
                        ' no RowValidating, the row check), and the move writes the table.
                        Table(f, "grdColumn").Rows.Add("P", "tp")
                        Dim source As BindingSource = CType(g.DataSource, BindingSource)
                        source.Position = source.Count - 1
                        source.Position = 0
                    End Sub)
        Assert.Equal("A|ta|fa;Q|tq|fq", Rows("GsRvt_Columns"))
    End Sub
End Class
