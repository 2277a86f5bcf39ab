''' <summary>
''' Wraps a COM-exposed reporting SDK for late-bound callers. Configuration properties are set
''' first; then any public call lazily builds a chain of cached objects and reuses each link
''' afterwards. The chain is bridge, application, repository for listing reports and folders, and
''' bridge, integrator, launcher for launching tools and syncing users. Every stub calls AssertReady
''' first, so calls fail until the path, tenant, system user and catalog are set. Settings and
''' session variables are copied only when the repository or integrator is first built, so later
''' changes do not reach the cached objects.
''' </summary>
Public Class SDK

  ''' <summary>
  ''' Cached repository, taken from index 0 of the application's Repositories on first use; no shown
  ''' code resets it.
  ''' </summary>
  Private objRepository As Object

#Region "API Start Up"

  Private mstrSDKAssemblyPath As String = ""
  ''' <summary>
  ''' These four cached objects are declared As Object, so every member call on them is resolved at
  ''' run time and a wrong member name fails only when that line runs.
  ''' </summary>
  Private objAppBridge As Object 'Evdavia.NET4.COM.Bridge
  Private objApp As Object 'Evdavia.NET.Application
  Private objIntegrator As Object 'Evdavia.NET.Integration.SDK.Integrator
  Private objLauncher As Object 'Evdavia.NET.Integration.SDK.Launcher
  ''' <summary>
  ''' Stays Nothing until the first AddSessionVariable; its contents are forwarded only when the
  ''' integrator is first created.
  ''' </summary>
  Private mclnSessionVariables As Collection
  Private mstrTenantCode As String = ""
  Private mstrSystemUser As String = ""
  Private mstrDatabaseServer As String = ""
  Private mstrDatabaseCatalog As String = ""
  Private mstrDatabaseUser As String = ""
  Private mstrDatabasePassword As String = ""

#End Region

#Region "Properties"

  ''' <summary>
  ''' Untyped property; the setter adds a trailing backslash so that file names can be appended
  ''' directly, e.g. "C:\sdk" becomes "C:\sdk\" and "C:\sdk\" is kept as is.
  ''' </summary>
  Public Property SDKAssemblyPath()
    Get
      Return mstrSDKAssemblyPath
    End Get
    Set(ByVal Value)
      mstrSDKAssemblyPath = CStr(Value)
      ' Guards the Substring call, which would get a start index of -1 on an empty string and
      ' throw.
      If mstrSDKAssemblyPath.Length > 0 Then
        If Not mstrSDKAssemblyPath.Substring(mstrSDKAssemblyPath.Length - 1, 1) = "\" Then mstrSDKAssemblyPath += "\"
      End If
    End Set
  End Property

  Public Property TenantCode() As String
    Get
      Return mstrTenantCode
    End Get
    Set(ByVal value As String)
      mstrTenantCode = value
    End Set
  End Property

  Public Property SystemUser() As String
    Get
      Return mstrSystemUser
    End Get
    Set(ByVal value As String)
      mstrSystemUser = value
    End Set
  End Property

  ''' <summary>
  ''' Server, catalog, database user and password are read only by StubEvdaviaIntegrator into the
  ''' integrator's connection details; the repository chain does not use them.
  ''' </summary>
  Public Property DatabaseServer() As String
    Get
      Return mstrDatabaseServer
    End Get
    Set(ByVal value As String)
      mstrDatabaseServer = value
    End Set
  End Property

  Public Property DatabaseCatalog() As String
    Get
      Return mstrDatabaseCatalog
    End Get
    Set(ByVal value As String)
      mstrDatabaseCatalog = value
    End Set
  End Property

  Public Property DatabaseUser() As String
    Get
      Return mstrDatabaseUser
    End Get
    Set(ByVal value As String)
      mstrDatabaseUser = value
    End Set
  End Property

  Public Property DatabasePassword() As String
    Get
      Return mstrDatabasePassword
    End Get
    Set(ByVal value As String)
      mstrDatabasePassword = value
    End Set
  End Property

#End Region

#Region "API Stub Functions"

  ''' <summary>
  ''' Precondition for every stub. It throws on the first failed check: path, Evdavia.NET.dll,
  ''' tenant, system user, then catalog. Server, database user and password are not checked here.
  ''' </summary>
  Private Sub AssertReady()

    If mstrSDKAssemblyPath.Length <= 0 Then
      Throw New Exception("The path where the Evdavia.Integration.SDK components are located has not been specified.")
    Else
      ' The folder is checked before the file so the two messages can differ; the file path relies
      ' on the trailing backslash added by the SDKAssemblyPath setter.
      If System.IO.Directory.Exists(mstrSDKAssemblyPath) Then
        If Not System.IO.File.Exists(mstrSDKAssemblyPath & "Evdavia.NET.dll") Then Throw New Exception(String.Format("The path specified {0} for the Evdavia.Integration.SDK components does not contain the file Evdavia.NET.dll.", mstrSDKAssemblyPath))
      Else
        Throw New Exception(String.Format("The path specified {0} for the Evdavia.Integration.SDK components does not exist.", mstrSDKAssemblyPath))
      End If
    End If

    If mstrTenantCode.Length <= 0 Then
      Throw New Exception("Please set the Property TenantCode before using the object.")
    ElseIf mstrSystemUser.Length <= 0 Then
      Throw New Exception("Please set the Property SystemUser before using the object.")
    ElseIf mstrDatabaseCatalog.Length <= 0 Then
      Throw New Exception("Please set the Property DatabaseCatalog before using the object.")
    End If

  End Sub

  Private Function StubEvdaviaCOMBridge()

    Me.AssertReady()

    ' Created once per SDK instance through the registered COM ProgID, then shared by the
    ' application and integrator stubs.
    If Me.objAppBridge Is Nothing Then
      Me.objAppBridge = CreateObject("Evdavia.NET4.COM.Bridge")
    End If

    StubEvdaviaCOMBridge = Me.objAppBridge

  End Function

  Private Function StubEvdaviaApplication()

    Me.AssertReady()

    If Me.objApp Is Nothing Then
      ' The bridge loads the application class from the DLL in the configured folder; the path is
      ' read only on this first call.
      Me.objApp = Me.StubEvdaviaCOMBridge().GetObject(Me.mstrSDKAssemblyPath & "Evdavia.Net.dll", "Evdavia.Net.Application")
    End If

    StubEvdaviaApplication = Me.objApp

  End Function

  Private Function StubEvdaviaRepository() As Object


    AssertReady()

    If Me.objRepository Is Nothing Then
      ' Takes the first repository and sets its user to the literal "system", not the SystemUser
      ' property; the tenant code is copied only at this moment.
      Me.objRepository = Me.StubEvdaviaApplication().Repositories(0)
      Me.objRepository.User = "system"
      Me.objRepository.TenantCode = Me.mstrTenantCode
    End If

    StubEvdaviaRepository = Me.objRepository


  End Function

  Private Function StubEvdaviaIntegrator()

    Me.AssertReady()

    If Me.objIntegrator Is Nothing Then
      Me.objIntegrator = Me.StubEvdaviaCOMBridge().GetObject(Me.mstrSDKAssemblyPath & "Evdavia.NET.Integration.SDK.dll", "Evdavia.NET.Integration.SDK.Integrator")
      ' Copies user, tenant and all four connection values once; later property changes leave the
      ' cached integrator as it is.
      Me.objIntegrator.SystemUser.User = Me.mstrSystemUser
      Me.objIntegrator.TenantCode = Me.mstrTenantCode
      With Me.objIntegrator.DatabaseConnectionDetails
        .Server = Me.mstrDatabaseServer
        .Catalog = Me.mstrDatabaseCatalog
        .UserName = Me.mstrDatabaseUser
        .Password = Me.mstrDatabasePassword
      End With
      If Not Me.mclnSessionVariables Is Nothing Then
        With Me.objIntegrator
          ' Session variables are forwarded in the order they were added, each with True as the
          ' third argument.
          For Each lobjSessionVariable As SessionVariable In Me.mclnSessionVariables
            .AddSessionVariable(lobjSessionVariable.Name, lobjSessionVariable.Value, True)
          Next
        End With
      End If
      ' Called once, after tenant, user, connection and session variables have been set on the
      ' integrator.
      Me.objIntegrator.LoadLicenseIntegrationLibrary()
    End If

    StubEvdaviaIntegrator = Me.objIntegrator

  End Function

  Private Function StubEvdaviaLauncher()

    Me.AssertReady()

    If Me.objLauncher Is Nothing Then
      ' Building the launcher goes through StubEvdaviaIntegrator, so the first launch also creates
      ' and configures the integrator.
      Me.objLauncher = Me.StubEvdaviaIntegrator().Launcher
    End If

    StubEvdaviaLauncher = Me.objLauncher

  End Function

#End Region

#Region "COM functions"

  Public Function LaunchReportManager() As Integer
    ' Each Launch method returns the launcher's integer result unchanged and throws whatever
    ' AssertReady or the stubs throw.
    LaunchReportManager = Me.StubEvdaviaLauncher().LaunchReportManager()
  End Function

  Public Function LaunchAdministratorTool() As Integer
    LaunchAdministratorTool = Me.StubEvdaviaLauncher().LaunchAdministratorTool()
  End Function

  Public Function LaunchSecurityManager() As Integer
    LaunchSecurityManager = Me.StubEvdaviaLauncher().LaunchSecurityManager()
  End Function

  Public Function LaunchLicenseManager() As Integer
    LaunchLicenseManager = Me.StubEvdaviaLauncher().LaunchLicenseManager()
  End Function

  Public Function LaunchOLAPManager() As Integer
    LaunchOLAPManager = Me.StubEvdaviaLauncher().LaunchOLAPManager()
  End Function

  Public Function LaunchViewer() As Integer
    LaunchViewer = Me.StubEvdaviaLauncher().LaunchViewer()
  End Function

  Public Function LaunchCommunity() As Integer
    LaunchCommunity = Me.StubEvdaviaLauncher().LaunchCommunity()
  End Function

  Public Function LaunchReport(ByVal Id As Long) As Integer
    LaunchReport = Me.StubEvdaviaLauncher().LaunchReport(Id)
  End Function

  Public ReadOnly Property PublishedReports() As Collection
    Get
      ' Every read builds a new Collection of new wrapper objects, so objects from two reads are
      ' never the same references; reports include Description.
      PublishedReports = COMWrapperWorkerProcs.GetVB6CollectionFromEvdaviaCollection(Me.StubEvdaviaRepository().PublishedReports, COMWrapperWorkerProcs.eEvdaviaObjectType.eReport, True)
    End Get
  End Property

  Public ReadOnly Property Reports() As Collection
    Get
      Reports = COMWrapperWorkerProcs.GetVB6CollectionFromEvdaviaCollection(Me.StubEvdaviaRepository().Reports, COMWrapperWorkerProcs.eEvdaviaObjectType.eReport, True)
    End Get
  End Property

  Public ReadOnly Property Folders() As Collection
    Get
      ' Folders are converted without descriptions and carry only id, Name and BaseObject, which
      ' Folder.Reports and Folder.PublishedReports need.
      Folders = COMWrapperWorkerProcs.GetVB6CollectionFromEvdaviaCollection(Me.StubEvdaviaRepository().Folders, COMWrapperWorkerProcs.eEvdaviaObjectType.eFolder)
    End Get
  End Property

#End Region


  ''' <summary>
  ''' Variables must be added before the first call that builds the integrator; those added later
  ''' are stored but never sent. Collection.Add without a key accepts duplicate names.
  ''' </summary>
  Public Sub AddSessionVariable(ByVal Name As String, ByVal Value As String)

    If Me.mclnSessionVariables Is Nothing Then
      Me.mclnSessionVariables = New Collection
    End If
    Me.mclnSessionVariables.Add(New SessionVariable(Name, Value))

  End Sub

  ''' <summary>
  ''' UserName holds pipe-separated names, e.g. "anna|ben" syncs two users. With AdminUser, the same
  ''' names are also passed as admins. Otherwise the admin list is empty. One
  ''' Password and the TenantCode apply to all names.
  ''' </summary>
  Public Sub CreateUser(UserName As Object, Password As String, AdminUser As Boolean)

    Dim lobjEvdaviaIntegrator As Object
    lobjEvdaviaIntegrator = Me.StubEvdaviaIntegrator

    ' IIf evaluates both branches, so the second Split runs even when AdminUser is False; the
    ' TenantCode property is passed, not the tenant copied into the integrator.
    lobjEvdaviaIntegrator.SyncUsers(Split(UserName, "|"), IIf(AdminUser, Split(UserName, "|"), New String() {}), Password, TenantCode)


  End Sub


End Class

#Region "VB6 Helper Classes and Functions"

''' <summary>
''' Plain data holder and base class for Report and Folder; BaseObject is Friend, so only code in
''' this assembly can set or read the underlying SDK object.
''' </summary>
Public Class EvdaviaObject

  Private mlngID As Integer
  Private mstrName As String
  Private mstrCode As String
  Private mstrSystemCode As String
  Private mstrModuleCode As String
  Private mobjBaseObject As Object


  Public Property id() As Integer
    Get
      Return mlngID
    End Get
    Set(ByVal Value As Integer)
      mlngID = Value
    End Set
  End Property


  Public Property Name() As String
    Get
      Return mstrName
    End Get
    Set(ByVal Value As String)
      mstrName = Value
    End Set
  End Property
  Public Property Code() As String
    Get
      Return mstrCode
    End Get
    Set(ByVal Value As String)
      mstrCode = Value
    End Set
  End Property
  Public Property SystemCode() As String
    Get
      Return mstrSystemCode
    End Get
    Set(ByVal Value As String)
      mstrSystemCode = Value
    End Set
  End Property
  Public Property ModuleCode() As String
    Get
      Return mstrModuleCode
    End Get
    Set(ByVal Value As String)
      mstrModuleCode = Value
    End Set
  End Property
  Friend Property BaseObject() As Object
    Get
      Return mobjBaseObject
    End Get
    Set(ByVal Value As Object)
      mobjBaseObject = Value
    End Set
  End Property

End Class

Public Class Report
  Inherits EvdaviaObject
  ''' <summary>
  ''' Filled only when the conversion routine runs with IncludeDescriptionProperty True, which every
  ''' shown report caller passes.
  ''' </summary>
  Private mstrDescription As String

  Public Property Description() As String
    Get
      Return mstrDescription
    End Get
    Set(ByVal Value As String)
      mstrDescription = Value
    End Set
  End Property

  ''' <summary>
  ''' Only reports built by GetVB6CollectionFromEvdaviaCollection have BaseObject set. A Report
  ''' created directly has Nothing there.
  ''' </summary>
  Public Sub Run()
    ' Late-bound call forwarded to the underlying SDK report object.
    BaseObject.Run()
  End Sub

End Class

Public Class Folder
  Inherits EvdaviaObject

  Public Function Reports() As Collection
    ' Uses the folder's underlying SDK object and returns new report wrappers, with descriptions,
    ' on each call.
    Reports = COMWrapperWorkerProcs.GetVB6CollectionFromEvdaviaCollection(Me.BaseObject.Reports, COMWrapperWorkerProcs.eEvdaviaObjectType.eReport, True)
  End Function

  Public Function PublishedReports() As Collection
    PublishedReports = COMWrapperWorkerProcs.GetVB6CollectionFromEvdaviaCollection(Me.BaseObject.PublishedReports, COMWrapperWorkerProcs.eEvdaviaObjectType.eReport, True)
  End Function

End Class

''' <summary>
''' Name and value pair queued by SDK.AddSessionVariable until the integrator is built.
''' </summary>
Public Class SessionVariable

  Private mstrName As String
  Private mstrValue As String

  Public Property Name() As String
    Get
      Name = mstrName
    End Get
    Set(ByVal Value As String)
      mstrName = Value
    End Set
  End Property

  Public Property Value() As String
    Get
      Value = mstrValue
    End Get
    Set(ByVal Value As String)
      mstrValue = Value
    End Set
  End Property

  Sub New(ByVal Name As String, ByVal Value As String)
    ' The parameters shadow the properties, so Me. is needed to assign through the properties
    ' instead of to the parameters.
    Me.Name = Name
    Me.Value = Value
  End Sub

End Class

#End Region
