''' <summary>
''' Licensing values read by the host. Every property returns a fixed value, so changing any
''' licensing detail means editing this class and rebuilding.
''' </summary>
Public Class BILicensing
  Inherits Base.MyIntegratedLicensing

  '>>> ENTER SEMICOLON SEPARATED LIST OF INTEGRATION KEY GUIDS BELOW <<<
  ' Please ensure you enter your own unique integration key(s) here.
  '
  ' 5555ABCD-0000-AAAA-0000-ABC111111111
  ' 5555EFGH-0000-AAAA-0000-ABC111111111
  '
  ' Generate your own GUIDs with tools\GenerateGUID.bat
  '
  ' The following integration keys are reserved for testing:
  ' 5555DDD0-0000-AAAA-0000-ABC111111111
  ' 5555DDD1-0000-AAAA-0000-ABC111111111
  ' 5555DDD2-0000-AAAA-0000-ABC111111111
  ' 5555DDD3-0000-AAAA-0000-ABC111111111
  '
  ' Read the UsingYourOwnIntegrationKey_license.txt for more information before sharing your integration key with anyone.
  '
  Private Const SAMPLE_INTEGRATION_KEY As String = _
      "00000000-0000-0000-0000-000000000000"
  '^^^^ENTER SEMICOLON SEPARATED LIST OF INTEGRATION KEY GUIDS ABOVE^^^

  Public Overrides ReadOnly Property TrialMechanismDays() As Long
    Get
      ' Length of the trial period, in days.
      Return 30
    End Get
  End Property

  Public Overrides ReadOnly Property AdministratorToolLicensed() As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overrides ReadOnly Property IntegrationKey() As String
    Get
      ' Returns the constant above as written. Each key in that list is separated by a
      ' semicolon, and any spacing is passed along unchanged.
      Return SAMPLE_INTEGRATION_KEY
    End Get
  End Property

  'The old way was to compare product codes, e.g IntegrationProductCodeMatch = ACCPAC_Key AndAlso Already implemented, not recommended for  e.g. Accpac however
  'The new way is to compare GUIDs , e.g IntegrationKey = ACCPAC_Key where applicable.
  '
  Public Overrides ReadOnly Property ReportManagerLicenses() As Long
    Get
      ' Number of Report Manager licenses granted to this integration.
      Return 1
    End Get
  End Property

  Public Overrides ReadOnly Property RegisteredCompanyName() As String
    Get
      Return "Sample Company (Pty) Ltd"
    End Get
  End Property

  Public Overrides ReadOnly Property IntegrationPartner() As String
    Get
      Return "Sample Integration Partner"
    End Get
  End Property

  Public Overrides ReadOnly Property AutomaticallyMigrateWorkstationLicenses() As Boolean
    Get
      ' Returning False turns off automatic migration of workstation licenses.
      Return False
    End Get
  End Property

End Class
