Imports QDV_Macro
Imports Xunit

Public Class MacroTests
    ''' <summary>
    ''' The path is relative to the test output folder.
    ''' </summary>
    Private Es As Qdv.UserApi.Estimate = example.Program.Load("../../../../example/estimate.txt")
    Private Context As New Qdv.UserApi.CallingContext
    ''' <summary>
    ''' The extension makes a new name that does not exist until the first save. Written records, at
    ''' each click, whether the workbook was already there.
    ''' </summary>
    Private File As String = IO.Path.GetTempFileName() + ".xlsx", Written As New List(Of Boolean)

    Private Sub Answering(ByVal act As Action(Of Form), ByVal body As Action)
        Using t As New Timer With {.Enabled = True}
            ' The timer ticks on the UI thread while body blocks in a modal dialog. Each tick
            ' hands the most recently opened form to act.
            AddHandler t.Tick, Sub() Application.OpenForms.Cast(Of Form).Reverse().Take(1).ToList().ForEach(Sub(f) f.BeginInvoke(New Action(Sub() act(f))))
            body()
        End Using
    End Sub

    <Fact>
    Public Sub CancellingTheExplanationCancelsTheMacro()
        Answering(Sub(f) f.DialogResult = DialogResult.Cancel, Sub() Startup.EntryMethod(Es, Context))
        Assert.True(Context.MustCancel)
    End Sub

    Private Sub FillAndClick(ByVal f As Form)
        ' Any other dialog is confirmed, so only frmSources gets filled in.
        If TypeOf f IsNot frmSources Then f.DialogResult = DialogResult.OK : Exit Sub
        f.Controls(1).Text = "10"
        ' The first attempt leaves the overhead box blank, so validation rejects it. The next tick
        ' fills both boxes.
        f.Controls(3).Text = If(Written.Count = 0, "", "10")
        Written.Add(IO.File.Exists(File))
        CType(f.Controls(0), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub DecomposesEachPriceIntoTheWorkbook()
        Answering(AddressOf FillAndClick, Sub() Call New frmSources(Es, Context, File) With {.version = " - V3.12"}.ShowDialog())
        ' There are two clicks, and the file existed before neither of them, so the rejected click
        ' saved nothing.
        Assert.Equal({False, False}, Written)
        Dim cells = New OfficeOpenXml.ExcelPackage(New IO.FileInfo(File)).Workbook.Worksheets("Décomposition").Cells("A2:I3").Value
        ' The range skips the header. Enduit: costs 40 times 1.2 give 48, and a price of 54 gives
        ' a margin of 6*100/48 = 12.5.
        Assert.Equal("Béton;40;20;30;10;10;10;25;150;Enduit;20;10;5;5;10;10;12.5;54", String.Join(";", CType(cells, Object(,)).Cast(Of Object)))
        Assert.False(Context.MustCancel)
    End Sub
End Class
