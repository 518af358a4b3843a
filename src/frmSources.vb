Imports OfficeOpenXml

Public Class frmSources
    Inherits Form
    ''' <summary>
    ''' The caller sets this before showing the form; it feeds the window title and the success
    ''' caption.
    ''' </summary>
    Public version As String

    Public Sub New(ByVal Es As Qdv.UserApi.IEstimate, ByVal Context As Qdv.UserApi.ICallingContext, ByVal FileName As String)
        Dim txtFraisGeneraux As New TextBox, txtImpots As New TextBox, btnDecomposer As New Button With {.Text = "Décomposer"}
        ' BringToFront moves each added control to index 0, so afterwards the button is
        ' Controls(0), the tax box Controls(1) and the overhead box Controls(3). Top docking then
        ' stacks them on screen in the listed order.
        For Each c As Control In {New Label With {.Text = "Frais généraux (%)"}, txtFraisGeneraux, New Label With {.Text = "Impôts et taxes (%)"}, txtImpots, btnDecomposer}
            c.Dock = DockStyle.Top
            Controls.Add(c)
            c.BringToFront()
        Next
        AddHandler Load, Sub() Text = "Décomposition " + version
        AddHandler btnDecomposer.Click, Sub()
            ' A blank or non-numeric box exits here before Close, so the form stays open for
            ' another try.
            If Not IsNumeric(txtFraisGeneraux.Text) Or Not IsNumeric(txtImpots.Text) Then
                MessageBox.Show("Pourcentages attendus", "Error!")
                Exit Sub
            End If
            Try
                Dim fraisGeneraux As Double = CDbl(txtFraisGeneraux.Text), impots As Double = CDbl(txtImpots.Text)
                Dim lignes As New List(Of Object()) From {New Object() {"Désignation", "Salaires et indemnités", "Charges salariales", "Matériaux", "Matériel", "Frais généraux (%)", "Impôts et taxes (%)", "Marge (%)", "Prix unitaire"}}
                For Each row As Dictionary(Of String, Object) In Es.CurrentVersion.Wbs.Rows
                    ' Val reads the leading number of each cost; a mnemonic absent from the row
                    ' throws and is handled by the Catch below.
                    Dim d() As Double = {"WBS_LabourPerUnit", "WBS_LabourChargesPerUnit", "WBS_MaterialsPerUnit", "WBS_EquipmentPerUnit"}.Select(Function(m) Val(row(m))).ToArray()
                    ' For example, costs 40+20+30+10=100 with 10% overhead and 10% tax give a
                    ' total of 120, and a price of 150 gives (150-120)*100/120 = 25% margin. A
                    ' zero total makes this a Double division by zero, which does not throw.
                    Dim total As Double = d.Sum() * (100 + fraisGeneraux + impots) / 100, prix As Double = Val(row("WBS_SellingPricePerUnit"))
                    lignes.Add({row("WBS_Description"), d(0), d(1), d(2), d(3), fraisGeneraux, impots, (prix - total) * 100 / total, prix})
                Next
                Dim package As New ExcelPackage(New IO.FileInfo(FileName))
                ' The existing sheet is reused when the lookup finds it, otherwise a new one is
                ' added. The rows are written from A1, header first.
                Call If(package.Workbook.Worksheets("Décomposition"), package.Workbook.Worksheets.Add("Décomposition")).Cells(1, 1).LoadFromArrays(lignes)
                package.Save()
                MessageBox.Show("Décomposition enregistrée dans " + FileName, "Information " + version)
            Catch ex As System.Exception
                MessageBox.Show(ex.Message, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' Any failure, including a save error, asks the host to cancel the macro.
                Context.MustCancel = True
            End Try
            Close()
        End Sub
    End Sub
End Class
