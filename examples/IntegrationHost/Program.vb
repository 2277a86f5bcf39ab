Imports System.Reflection
Imports Evdavia.NET

''' <summary>
''' Does the BI host's part: loads an integration plug-in and reads each of its parts.
''' </summary>
Module Program

  ''' <summary>
  ''' The plug-in path comes from the first argument; without one, the sample integration assembly
  ''' is expected beside this executable.
  ''' </summary>
  Sub Main(args As String())
    Dim pluginPath = If(args.Length > 0, args(0), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Evdavia.NET.Integration.Sample.dll"))
    ' This takes the first concrete type that can be assigned to Base. First throws
    ' InvalidOperationException if no such type exists, and GetTypes throws if any type in the
    ' assembly fails to load.
    Dim pluginType = Assembly.LoadFrom(pluginPath).GetTypes().First(Function(t) GetType(Base).IsAssignableFrom(t) AndAlso Not t.IsAbstract)
    ' Activator.CreateInstance needs a public parameterless constructor on the chosen type.
    Dim plugin = DirectCast(Activator.CreateInstance(pluginType), Base)

    Console.WriteLine("Plug-in: {0}, database {1}", pluginType.FullName, plugin.DatabaseSystemType)
    With plugin.Licensing
      Console.WriteLine("Licensing: key {0}, trial {1} days, {2} Report Manager licence(s), {3} / {4}", .IntegrationKey, .TrialMechanismDays, .ReportManagerLicenses, .RegisteredCompanyName, .IntegrationPartner)
    End With
    With plugin.Repository
      Console.WriteLine("Repository: {0} (metadata {1}, templates {2})", .Path, .MetaDataCAB, .TemplatesCAB)
    End With
    With plugin.WhiteLabelling
      Console.WriteLine("White-labelling: {0} for {1} {2}, administrator '{3}', OLAP '{4}', splash {5}x{6}", .ProductName, .IntegratedProductName, .IntegratedProductVersion, .AdministratorAlias, .OLAPManagerAlias, .SplashScreenImage.Width, .SplashScreenImage.Height)
      ' Each overrider is a key and message pair. Newlines in the message become spaces so every
      ' message prints on one line, since some messages contain blank lines.
      For Each overrider In .ErrorMessagesResourceOverriders
        Console.WriteLine("  message {0}: {1}", overrider.Key, overrider.Value.Replace(Environment.NewLine, " "))
      Next
    End With
    With plugin.FeautrueSupport
      Console.WriteLine("Features: ETL {0}, tenanting {1}, scheduling {2}, direct query {3}", .ETL, .Tenanting, .SchedulingReports, .DirectQuery)
    End With
    ' PostReportRun is called with empty strings and Nothing only to show the action the plug-in
    ' returns after a report run.
    Console.WriteLine("After a report run: {0}", plugin.AppEvents.PostReportRun(True, "", "", Nothing))
  End Sub

End Module
