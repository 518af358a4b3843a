' Stand-in for the host program's API.
Public Interface ICallingContext
    Property MustCancel As Boolean
End Interface
Public Interface IEstimate
    ReadOnly Property CurrentVersion As EstimateVersion
End Interface
Public Class CallingContext
    Implements ICallingContext
    Public Property MustCancel As Boolean Implements ICallingContext.MustCancel
End Class
Public Class Estimate
    Implements IEstimate
    Public ReadOnly Property CurrentVersion As New EstimateVersion Implements IEstimate.CurrentVersion
End Class
Public Class EstimateVersion
    Public ReadOnly Wbs As New Wbs
End Class
Public Class Wbs
    Public ReadOnly ColumnMappings As New List(Of ColumnMapping)
    Public ReadOnly Rows As New List(Of Dictionary(Of String, Object))
End Class
Public Class ColumnMapping
    Public Mnemonic As String
End Class
