Imports Autodesk.Revit.UI

''' <summary>The export job, run from the host start with its dialogs answered.</summary>
Public Class ExportJobTests

    ''' <summary>A fresh copy of the test model in a folder of its own.</summary>
    Public Shared Function CopyModel(Optional ByVal name As String = "model.rvt") As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "gsrevit-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim target As String = Path.Combine(dir, "model.rvt")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name), target)
        Return target
    End Function

    ''' <summary>Runs the export with the options set by the action, and returns the GSA file's lines.</summary>
    Public Shared Function Export(ByVal model As String, Optional ByVal options As Action(Of Form) = Nothing) As String()
        Dim res As Result = New HostScript().
            Answer("Export to Pellenex GSA", Sub(f)
                                                 HostScript.Find(Of CheckBox)(f, "openGsaSessionCheckBox").Checked = False
                                                 If options IsNot Nothing Then options(f)
                                                 HostScript.Find(Of Button)(f, "okButton").PerformClick()
                                             End Sub).
            CloseLog("Export to Pellenex GSA - Log").
            Run("ExportToGsa", model)
        Assert.Equal(Result.Succeeded, res)
        Return File.ReadAllLines(Path.ChangeExtension(model, "gwb"))
    End Function

    Private Shared Function Count(ByVal lines As String(), ByVal record As String) As Integer
        Return lines.Count(Function(l) l.StartsWith(record & ","))
    End Function

    <Fact>
    Public Sub ExportWritesTheModelAndTheLog()
        Dim model As String = CopyModel()
        Dim gwb As String() = Export(model)
        Assert.Equal(2, Count(gwb, "GRID_PLANE"))
        Assert.Equal(3, Count(gwb, "GRID_LINE"))
        Assert.Equal(4, Count(gwb, "MEMB"))
        Assert.Equal(3, Count(gwb, "PROP_SEC"))
        Assert.Equal(2, Count(gwb, "MAT"))
        Assert.Equal(2, Count(gwb, "AREA"))
        Dim log As String = File.ReadAllText(Path.ChangeExtension(model, "rtf"))
        Assert.Contains("Number of new Elements = 4", log)
    End Sub
End Class
