Imports Evdavia.NET
Imports Evdavia.NET.Interfaces

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Reads the integration plug-in the way the BI host does: through Base and its interfaces.
''' </summary>
Public Class IntegrationSampleTests

  ''' <summary>
  ''' xUnit builds a new class instance per test, so each test gets its own plug-in. The field is
  ''' typed as Base so only what the host sees is exercised.
  ''' </summary>
  Private ReadOnly Plugin As Base = New Evdavia.NET.Integration.Sample.IntegratorSample

  <Fact>
  Public Sub LicensingAndDatabaseType()
    Assert.Equal(Types.eConnectionTypes.SQL, Plugin.DatabaseSystemType)
    Dim lic As ILicensor = Plugin.Licensing
    ' The L suffix keeps the expected counts Long, matching the licensing properties.
    Assert.Equal(30L, lic.TrialMechanismDays)
    Assert.Equal(1L, lic.ReportManagerLicenses)
    Assert.True(lic.AdministratorToolLicensed)
    Assert.False(lic.AutomaticallyMigrateWorkstationLicenses)
    Assert.Equal("00000000-0000-0000-0000-000000000000", lic.IntegrationKey)
    Assert.Equal("Sample Company (Pty) Ltd", lic.RegisteredCompanyName)
    Assert.Equal("Sample Integration Partner", lic.IntegrationPartner)
  End Sub

  <Fact>
  Public Sub RepositoryLivesUnderLocalApplicationData()
    Dim repo As IRepository = Plugin.Repository
    ' The expected path is joined with a literal backslash, so the plug-in must return exactly
    ' this Windows-style path below LocalApplicationData.
    Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Evdavia (Pty) Ltd\Integration SDK\SampleBIMetadata", repo.Path)
    ' Both CAB files are expected directly inside the repository folder, so moving Path moves them
    ' too.
    Assert.Equal(System.IO.Path.Combine(repo.Path, "MetaData.cab"), repo.MetaDataCAB)
    Assert.Equal(System.IO.Path.Combine(repo.Path, "Templates.cab"), repo.TemplatesCAB)
  End Sub

  <Fact>
  Public Sub WhiteLabellingNamesIconsAndOverriders()
    Dim wl As IWhiteLabelling = Plugin.WhiteLabelling
    Assert.Equal("Integrated BI", wl.ProductName)
    Assert.Equal("Connector", wl.AdministratorAlias)
    Assert.Equal("Analysis", wl.OLAPManagerAlias)
    Assert.Equal("Sample Application", wl.IntegratedProductName)
    Assert.Equal("1.0A", wl.IntegratedProductVersion)
    Assert.Equal("Run Custom Actions on Workbook", wl.PostRunEventOptionalOnReportsAlias)
    ' Every icon, including the splash image, must exist and have a positive width; the loop stops
    ' at the first one that fails.
    For Each icon In {wl.AdminToolIcon, wl.ReportManagerIcon, wl.OLAPIcon, wl.ViewerIcon, wl.AppIcon, wl.LicenseManagerIcon, wl.SecurityManagerIcon, wl.SplashScreenImage}
      Assert.NotNull(icon)
      Assert.True(icon.Width > 0)
    Next
    Assert.True(wl.UseResourceOverriders)
    Dim overriders = wl.ErrorMessagesResourceOverriders
    ' The keys are compared as a sequence, so the plug-in must return them in exactly this order.
    Assert.Equal({"BICORE_ALL_LICENCES_ASSIGNED", "ACCPAC_USER_WORKSTATION_MISMATCH"}, overriders.Select(Function(o) o.Key))
    ' The first message keeps a %1 placeholder to be filled in. The second contains a blank line,
    ' which is why the host sample flattens newlines before printing.
    Assert.Contains("%1", overriders(0).Value)
    Assert.Contains(Environment.NewLine & Environment.NewLine, overriders(1).Value)
  End Sub

  <Fact>
  Public Sub FeatureSwitchesAndEvents()
    Dim features As IFeatureSupport = Plugin.FeautrueSupport
    Assert.False(features.ETL)
    ' Nine switches are joined into one assertion, so a failure here does not say which switch is
    ' off.
    Assert.True(features.Tenanting AndAlso features.ShowProgressScreenOnReportStartUp AndAlso features.ChangeRepositoryLocation AndAlso features.DeskTopViewer AndAlso
                features.DirectQuery AndAlso features.ExportingReports AndAlso features.ImportingReports AndAlso features.ReportProtection AndAlso features.SchedulingReports)
    Dim events As IEvdaviaEvents = Plugin.AppEvents
    Assert.False(events.EventsDisabled)
    ' With events enabled, a successful run is expected to answer Ok.
    Assert.Equal(ContinuationAction.Ok, events.PostReportRun(True, "repository", "integrated", Nothing))
  End Sub

End Class
