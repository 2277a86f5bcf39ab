''' <summary>
''' Reports fixed feature switches to the base feature-support class, with no state and no input. Of
''' the ten flags overridden here, only ETL returns False; tenanting, the progress screen at report
''' start-up, changing the repository location, the desktop viewer, direct query, exporting,
''' importing, report protection and scheduling all return True. IntegratorSample.FeautrueSupport
''' creates a new instance on every read, so these constant answers are all the state there is.
''' </summary>
Public Class BIFeatureSupport
  Inherits Base.MyFeatureSupport

  Public Overrides ReadOnly Property ETL() As Boolean
    Get
      Return False
    End Get
  End Property

  Public Overrides ReadOnly Property Tenanting() As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overrides ReadOnly Property ShowProgressScreenOnReportStartUp() As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overrides ReadOnly Property ChangeRepositoryLocation() As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overrides ReadOnly Property DeskTopViewer() As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overrides ReadOnly Property DirectQuery() As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overrides ReadOnly Property ExportingReports() As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overrides ReadOnly Property ImportingReports() As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overrides ReadOnly Property ReportProtection() As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overrides ReadOnly Property SchedulingReports() As Boolean
    Get
      Return True
    End Get
  End Property
End Class
