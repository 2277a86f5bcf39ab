Imports ElsaRex.BIC.Helper.COMWrapper18

''' <summary>
''' The COM wrapper's SDK as a COM client drives it, against the BI host stand-in.
''' </summary>
Public Class SdkTests
  Implements IDisposable

  ''' <summary>
  ''' Each test instance gets its own repository folder, which Dispose deletes.
  ''' </summary>
  Private ReadOnly Repo As String = Path.Combine(Path.GetTempPath(), "sdk-" & Guid.NewGuid().ToString("N"))

  Public Sub New()
    Directory.CreateDirectory(Repo)
    ' Each row holds module, name, system, a published flag and an optional description. Only the
    ' first row is published and has a description.
    File.WriteAllLines(Path.Combine(Repo, "reports.txt"), {"Sales|Monthly|Live|1|Month end sales", "Sales|Weekly|Live|0", "Stock|Levels|Warehouse|0"})
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Directory.Delete(Repo, True)
  End Sub

  ''' <summary>
  ''' This sets the values the readiness checks demand, and passes the repository folder to the
  ''' integrator through a session variable.
  ''' </summary>
  Private Function ReadySdk() As SDK
    Dim sdk As New SDK
    sdk.SDKAssemblyPath = AppDomain.CurrentDomain.BaseDirectory
    sdk.TenantCode = "T1"
    sdk.SystemUser = "sys"
    sdk.DatabaseCatalog = "BI"
    sdk.AddSessionVariable("@REPOS_PATH@", Repo)
    Return sdk
  End Function

  <Fact>
  Public Sub AssertReadyChecksInOrder()
    Dim sdk As New SDK
    ' With nothing set, even reading Reports throws, and the first complaint is about the assembly
    ' path.
    Assert.Equal("The path where the Evdavia.Integration.SDK components are located has not been specified.", Assert.Throws(Of Exception)(Function() sdk.Reports).Message)
    sdk.SDKAssemblyPath = Repo & "/missing"
    Assert.Contains("does not exist.", Assert.Throws(Of Exception)(Function() sdk.LaunchViewer()).Message)
    sdk.SDKAssemblyPath = Repo
    Assert.Contains("does not contain the file Evdavia.NET.dll.", Assert.Throws(Of Exception)(Function() sdk.LaunchViewer()).Message)
    ' The path comes back with a trailing backslash added.
    Assert.Equal(Repo & "\", sdk.SDKAssemblyPath)
    sdk.SDKAssemblyPath = AppDomain.CurrentDomain.BaseDirectory
    ' The checks run in a fixed order: path exists, Evdavia.NET.dll present, TenantCode,
    ' SystemUser, then DatabaseCatalog. Setting each value reveals the next message.
    Assert.Equal("Please set the Property TenantCode before using the object.", Assert.Throws(Of Exception)(Function() sdk.LaunchViewer()).Message)
    sdk.TenantCode = "T1"
    Assert.Equal("Please set the Property SystemUser before using the object.", Assert.Throws(Of Exception)(Function() sdk.LaunchViewer()).Message)
    sdk.SystemUser = "sys"
    Assert.Equal("Please set the Property DatabaseCatalog before using the object.", Assert.Throws(Of Exception)(Function() sdk.LaunchViewer()).Message)
  End Sub

  <Fact>
  Public Sub SessionVariablesReachTheIntegratorAndLaunchesRun()
    Dim sdk = ReadySdk()
    ' Each launch returns 0 and appends a line to launches.log in the repository, which proves the
    ' session variable reached the integrator.
    Assert.Equal(0, sdk.LaunchReportManager())
    Assert.Equal(0, sdk.LaunchReport(42))
    Assert.Equal({"ReportManager", "Report 42"}, File.ReadAllLines(Path.Combine(Repo, "launches.log")))
  End Sub

  <Fact>
  Public Sub ReportsAndFoldersAreWrapped()
    Dim sdk = ReadySdk()
    sdk.LaunchViewer()
    Dim reports = sdk.Reports
    Assert.Equal(3, reports.Count)
    ' The collection is indexed from 1, so reports(1) is the first row, with id 1.
    Dim first As Report = reports(1)
    Assert.Equal(1, first.id)
    Assert.Equal("Monthly", first.Name)
    ' Code equals Name because the rows carry no separate code column.
    Assert.Equal("Monthly", first.Code)
    Assert.Equal("Live", first.SystemCode)
    Assert.Equal("Sales", first.ModuleCode)
    Assert.Equal("Month end sales", first.Description)
    ' Run appends the report's name to runs.log.
    first.Run()
    Assert.Equal({"Monthly"}, File.ReadAllLines(Path.Combine(Repo, "runs.log")))

    ' Only the first row carries the published flag 1.
    Assert.Equal(1, sdk.PublishedReports.Count)
    Dim folders = sdk.Folders
    ' Folders come from the module column, giving Sales and Stock, with Sales first; a folder's
    ' Code stays Nothing.
    Assert.Equal(2, folders.Count)
    Dim sales As Folder = folders(1)
    Assert.Equal("Sales", sales.Name)
    Assert.Null(sales.Code)
    ' Sales holds both Sales rows, but only Monthly is published.
    Assert.Equal(2, sales.Reports.Count)
    Assert.Equal("Monthly", CType(sales.PublishedReports(1), Report).Name)
  End Sub

  <Fact>
  Public Sub CreateUserSplitsNamesAndMarksAdmins()
    Dim sdk = ReadySdk()
    ' A pipe in the name gives two users. Each user is written as tenant|name|role, where True
    ' gives admin and False gives user, and lines are added in call order.
    sdk.CreateUser("anna|ben", "pw", True)
    sdk.CreateUser("carl", "pw", False)
    Assert.Equal({"T1|anna|admin", "T1|ben|admin", "T1|carl|user"}, File.ReadAllLines(Path.Combine(Repo, "users.txt")))
  End Sub

End Class
