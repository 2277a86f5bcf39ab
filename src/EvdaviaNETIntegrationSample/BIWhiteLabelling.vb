Public Class BIWhiteLabelling
  Inherits Base.MyWhiteLabelling

  Public Overrides ReadOnly Property ProductName() As String
    Get
      Return "Integrated BI"
    End Get
  End Property

  Public Overrides ReadOnly Property WebSiteHomeURL() As String
    Get
      ' Given as a host name only, without a scheme.
      Return "www.vendor.example"
    End Get
  End Property

  Public Overrides ReadOnly Property AdminToolIcon() As System.Drawing.Image
    Get
      Return My.Resources.Administrator1
    End Get
  End Property

  Public Overrides ReadOnly Property ReportManagerIcon() As System.Drawing.Image
    Get
      Return My.Resources.ReportManager1
    End Get
  End Property

  Public Overrides ReadOnly Property OLAPIcon() As System.Drawing.Image
    Get
      Return My.Resources.OLAPManager1
    End Get
  End Property

  Public Overrides ReadOnly Property ViewerIcon() As System.Drawing.Image
    Get
      Return My.Resources.ReportViewer1
    End Get
  End Property

  Public Overrides ReadOnly Property AppIcon() As System.Drawing.Image
    Get
      ' This is the only icon read from an Icon resource. ToBitmap is needed because the
      ' property returns an Image. The others use the Bitmap resources whose names end in 1.
      Return My.Resources.EvdaviaNew.ToBitmap
    End Get
  End Property

  Public Overrides ReadOnly Property LicenseManagerIcon() As System.Drawing.Image
    Get
      Return My.Resources.LicenseManager1
    End Get
  End Property

  Public Overrides ReadOnly Property SecurityManagerIcon() As System.Drawing.Image
    Get
      Return My.Resources.SecurityManager1
    End Get
  End Property

  Public Overrides ReadOnly Property AdministratorAlias() As String
    Get
      ' Name shown in place of the Administrator tool.
      Return "Connector"
    End Get
  End Property

  Public Overrides ReadOnly Property OLAPManagerAlias() As String
    Get
      ' Name shown in place of the OLAP Manager.
      Return "Analysis"
    End Get
  End Property

  Public Overrides ReadOnly Property IntegratedProductName() As String
    Get
      Return "Sample Application"
    End Get
  End Property

  Public Overrides ReadOnly Property IntegratedProductVersion() As String
    Get
      Return "1.0A"
    End Get
  End Property

  'The sample splashscreen you can change the graphic to use your own splashscreen
  'Just ensure your image is 350 X 140 ,so your image is not stretched to fill the splashscreen
  Public Overrides ReadOnly Property SplashScreenImage() As System.Drawing.Image
    Get
      Return My.Resources.splashscreenDrameTra_SDK
    End Get
  End Property

  'Specify if you want Resource Overriding
  Public Overrides ReadOnly Property UseResourceOverriders() As Boolean
    Get
      ' Must stay True for the entries in ErrorMessagesResourceOverriders below to take effect.
      Return True
    End Get
  End Property

  'Enter your message in the form param1 - %1 ~ param2 - %2 in messages that you want to see so
  'If you use Resource Overriding this is the only way to override messages which are %1 and %2 replaceable.
  'You can add your own special message keys here as shown in the example which does not exist in the standard distribution

  Public Overrides ReadOnly Property ErrorMessagesResourceOverriders() As Interfaces.ResourceOverrideCollection
    Get
      ' A new collection is built on every read, so changes to the returned collection do not
      ' carry over.
      Dim Out As New Interfaces.ResourceOverrideCollection

      ' Each entry pairs a message key with replacement text. The two NewLine values leave one
      ' blank line between the two sentences, and %1 stays in the text as a placeholder.
      Out.Add(New Interfaces.ResourceOverrider("BICORE_ALL_LICENCES_ASSIGNED", "All %1 licenses are assigned to other users." & System.Environment.NewLine & System.Environment.NewLine & "Please remove licenses no longer in use in the License Manager or Contact your system administrator."))

      'This is a special key added as an example for this sample project
      Out.Add(New Interfaces.ResourceOverrider("ACCPAC_USER_WORKSTATION_MISMATCH", "Your user login is currently only permitted to be used from workstation [%2]." & System.Environment.NewLine & System.Environment.NewLine & "Use License Manager to allow access to %1 from this workstation."))

      Return Out
    End Get
  End Property

  'Alter on Report Run Event Alias name to pick it up for your application in License Manager > Products > Options
  Public Overrides ReadOnly Property PostRunEventOptionalOnReportsAlias() As String
    Get
      Return "Run Custom Actions on Workbook"
    End Get
  End Property

End Class
