'Include the PostRunReport awnd call your custom Code in here if you need to

Public Class BIApplicationEvents
  Inherits Base.MyApplicationEvents

  Public Overrides ReadOnly Property EventsDisabled() As Boolean
    Get
      ' False keeps events switched on.
      Return False
    End Get
  End Property
  
  Public Overrides Function PostReportRun(ByVal Unattended As Boolean, _
                                          ByVal RepositoryConnectionString As String, _
                                          ByVal IntegratedDBConnectionString As String, _
                                          ByVal ExcelWorkbook As Object) As Interfaces.ContinuationAction
    ' Returns Ok without touching the workbook or either connection string. Every report run
    ' therefore continues as it is, attended or unattended.
    Return Interfaces.ContinuationAction.Ok
  End Function

End Class
