Imports DrameTra.ProductDetection
Imports DrameTra.ProductDetection.Ixvafen

''' <summary>
''' Ixvafen detection and Information, through the ERP helper's stand-in.
''' </summary>
Public Class IxvafenTests
  Implements IDisposable

  ''' <summary>
  ''' A fresh folder name per test instance keeps tests from seeing each other's folders.
  ''' </summary>
  Private ReadOnly SharedData As String = Path.Combine(Path.GetTempPath(), "ixvafen-" & Guid.NewGuid().ToString("N"))

  Public Sub New()
    Directory.CreateDirectory(SharedData)
    ' The environment variable is process-wide, which is why the test assembly turns off parallel
    ' test runs.
    Environment.SetEnvironmentVariable("SAI_SHARED_DATA_LOCATION", SharedData)
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Environment.SetEnvironmentVariable("SAI_SHARED_DATA_LOCATION", Nothing)
    ' The delete is recursive, so the folders the tests create below SharedData go too.
    Directory.Delete(SharedData, True)
  End Sub

  <Fact>
  Public Sub DetectsTheSqlFolderBelowTheSharedData()
    Dim d As ISIDetect = New Detector
    ' The folders are made with forward slashes, yet the expected path uses backslashes, so the
    ' detector builds the path itself rather than echoing this one.
    Directory.CreateDirectory(SharedData & "/BXDATA/SQL")
    d.RunDetection()
    Assert.True(d.Detected)
    Assert.Equal(SharedData & "\BXDATA\SQL", d.RepositoryFolder)
    Assert.Equal("SG300SQL", d.Code)
    ' A manual repository replaces the detected one exactly as given, with no normalising.
    d.SetRepositoryManually("/other")
    Assert.Equal("/other", d.RepositoryFolder)
  End Sub

  <Fact>
  Public Sub NotDetectedWithoutEachFolder()
    Dim d As ISIDetect = New Detector
    d.RunDetection()
    Assert.False(d.Detected)
    ' Until detection succeeds, reading RepositoryFolder throws instead of returning an empty
    ' value.
    Assert.Throws(Of ArgumentOutOfRangeException)(Function() d.RepositoryFolder)

    ' BXDATA alone is not enough; the SQL folder below it is also required.
    Directory.CreateDirectory(SharedData & "/BXDATA")
    d.RunDetection()
    Assert.False(d.Detected)

    ' Once the variable is cleared, even the full folder tree goes unnoticed, so detection depends
    ' only on the variable.
    Environment.SetEnvironmentVariable("SAI_SHARED_DATA_LOCATION", Nothing)
    Directory.CreateDirectory(SharedData & "/BXDATA/SQL")
    d.RunDetection()
    Assert.False(d.Detected)
  End Sub

  <Fact>
  Public Sub InformationReportsNoLicence()
    Dim info As New Information
    ' Information reads the same variable that the constructor set.
    Assert.Equal(SharedData, info.GetAccpacSharedDataLocation)
    Assert.True(info.NotLicensed)
    Assert.False(info.IsADMINOn)
    Assert.False(info.IsOLAPOn)
    Assert.False(info.IsGENIEOn)
    Assert.Equal(0L, info.ReportViewerLicCount)
    Assert.Equal(0L, info.ReportManagerLicCount)
    Assert.False(info.IsAccpacUserAccpacAuthorisedForModule("ADMIN", "GL0001", True, False))
  End Sub

End Class
