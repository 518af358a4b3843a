' Runs as a macro entry point on an estimate. An optional licence gate first reads the first line
' of a version file. An OK/Cancel notice then explains the price breakdown. On OK, the user picks
' an Excel file, which is passed with the estimate and calling context to frmSources, shown
' modally. Every abort path sets Context.MustCancel before leaving.
Imports System.IO

Public Class Startup
    Shared version As String = " - V3.12"
    Public Shared Sub EntryMethod(ByVal Es As Qdv.UserApi.IEstimate, ByVal Context As Qdv.UserApi.ICallingContext)

        ' The licence block below runs only when this value equals "Ultimate".
        Dim Entreprise As String = "Entreprise" 'Exemple d'utilisation d'un option de licence "Ultimate"
        If Entreprise = "Ultimate" Then
            Try
                ' Read version file
                Dim file As String = Application.StartupPath + "\QDVVersionNew.inf"

                Dim versionString As String = ""
                Dim readerfile As StreamReader = New StreamReader(file)
                Using (readerfile)
                    ' Only the first line of the version file is read. An empty file yields
                    ' Nothing, so the Contains call then throws into the Catch below.
                    versionString = readerfile.ReadLine()
                End Using

                If Not versionString.Contains("ULTIMATE") Then
                    MessageBox.Show("Cette macro n'est utilisable que pour la version Ultimate", "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' Signals cancellation back through the calling context, then stops before any
                    ' dialog appears.
                    Context.MustCancel = True
                    Exit Sub
                End If
            Catch ex As System.Exception
                MessageBox.Show(ex.Message, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Context.MustCancel = True
                Exit Sub
            End Try
        End If

        Dim ColExist As Boolean
        ColExist = Es.CurrentVersion.Wbs.ColumnMappings.Exists(Function(e) e.Mnemonic = "WBS_SellingPriceBeforeCoeffPerUnit")

        If ColExist = True Then
        End If

        Dim message As String = "Ceci est une macro qui réalise une décomposition des prix suivant l'article 10.3.3 du nouveau CCAG Travaux." + vbCrLf + vbCrLf + "10.3.3. Le sous-détail d'un prix unitaire donne le contenu du prix en indiquant :" + vbCrLf +
        "1° Les déboursés ou frais directs, décomposés en dépenses de salaires et indemnités du personnel, charges salariales, dépenses de matériaux et de matières consommables, dépenses de matériel" + vbCrLf +
        "2° Les frais généraux, d’une part, les impôts et taxes, d’autre part, exprimés par des pourcentages des déboursés 1° ci-dessus" + vbCrLf +
        "3° La marge pour risques et bénéfices, exprimés par un pourcentage de l’ensemble des deux postes précédents.)"
        ' The version suffix goes into the caption. Cancel aborts the call, and any other result
        ' proceeds to file selection.
        Dim response As DialogResult = MessageBox.Show(message, "Information " + version, MessageBoxButtons.OKCancel, MessageBoxIcon.Information)

        If response = DialogResult.Cancel Then
            Context.MustCancel = True
        Else
            Dim openFileDialog As New OpenFileDialog()
            openFileDialog.Filter = "Excel files |*.xlsx"
            openFileDialog.Title = "Décomposition " + version
            Dim frm As frmSources
            Try
                ' Closing the file dialog without choosing a file leaves MustCancel unset and
                ' simply ends the macro.
                If (openFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK) Then
                    frm = New frmSources(Es, Context, openFileDialog.FileName)
                    ' version is assigned after construction, so the frmSources constructor cannot
                    ' rely on it.
                    frm.version = version
                    frm.ShowDialog()
                End If
            Catch ex As System.Exception
                ' Exceptions from building or showing the form are reported here and cancel the
                ' call.
                MessageBox.Show(ex.Message, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Context.MustCancel = True
            End Try
        End If
    End Sub
End Class
