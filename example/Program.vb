' Stand-in for the host program: runs the macro on an estimate file.
Public Module Program
    Public Function Load(ByVal file As String) As Estimate
        ' The first line of the file holds the semicolon-separated column mnemonics. Each later
        ' line holds one row of values in the same column order.
        Dim Es As New Estimate, lines() As String = IO.File.ReadAllLines(file), mnemonics() As String = lines(0).Split(";"c)
        Es.CurrentVersion.Wbs.ColumnMappings.AddRange(mnemonics.Select(Function(m) New ColumnMapping With {.Mnemonic = m}))
        For Each values As String() In lines.Skip(1).Select(Function(l) l.Split(";"c))
            ' Zip pairs each value with the mnemonic at its position and stops at the shorter
            ' list. The values stay strings, and a repeated mnemonic makes ToDictionary throw.
            Es.CurrentVersion.Wbs.Rows.Add(mnemonics.Zip(values, Function(m, v) {m, v}).ToDictionary(Function(p) p(0), Function(p) CObj(p(1))))
        Next
        Return Es
    End Function

    Sub Main(ByVal args() As String)
        Dim Context As New CallingContext
        ' args(0) must be the path of the estimate file.
        QDV_Macro.Startup.EntryMethod(Load(args(0)), Context)
        Console.WriteLine("MustCancel: " & Context.MustCancel)
    End Sub
End Module
