Imports ElsaRex.BIC.Helper.COMWrapper18

''' <summary>
''' Does a COM client's part with the SDK: the repository folder is the argument, else a sample one
''' with two reports is made in the temp folder.
''' </summary>
Module Program

  Sub Main(args As String())
    Dim repository = If(args.Length > 0, args(0), IO.Path.Combine(IO.Path.GetTempPath(), "SampleRepository"))
    If args.Length = 0 Then
      IO.Directory.CreateDirectory(repository)
      IO.File.WriteAllLines(IO.Path.Combine(repository, "reports.txt"), {"Sales|Monthly Sales|Live|1", "Stock|Stock Levels|Live|0"})
    End If

    Dim sdk As New SDK
    sdk.SDKAssemblyPath = AppDomain.CurrentDomain.BaseDirectory
    sdk.TenantCode = "DEMO"
    sdk.SystemUser = "admin"
    sdk.DatabaseServer = "localhost"
    sdk.DatabaseCatalog = "BI"
    sdk.AddSessionVariable("@REPOS_PATH@", repository)

    Console.WriteLine("Launch Report Manager: {0}", sdk.LaunchReportManager())
    sdk.CreateUser("anna|ben", "secret", False)
    For Each r As Report In sdk.Reports
      Console.WriteLine("Report {0}: {1} ({2}, {3})", r.id, r.Name, r.ModuleCode, r.SystemCode)
    Next
    For Each r As Report In sdk.PublishedReports
      Console.WriteLine("Published: {0}", r.Name)
    Next
    For Each f As Folder In sdk.Folders
      Console.WriteLine("Folder {0}: {1} report(s)", f.Name, f.Reports.Count)
    Next
    Console.WriteLine("Repository {0}: users.txt and launches.log written there", repository)
  End Sub

End Module
