''' <summary>
''' Wraps calls to the COM object registered as SAI_BRIDGE_HELPER.CHelper, created late-bound with
''' CreateObject. Each property and function creates a fresh instance, makes one call and drops the
''' reference, so no state is kept between calls. Only the shared data location catches failures and
''' turns them into an empty string. The flag properties, the count properties and the authorisation
''' check let COM errors reach the caller.
''' </summary>
Public Class Information
    Public ReadOnly Property GetAccpacSharedDataLocation As String
        Get
            Try
                ' An unregistered ProgID makes CreateObject throw, and the Catch below turns
                ' that into an empty string.
                Dim obj As Object = CreateObject("SAI_BRIDGE_HELPER.CHelper")
                GetAccpacSharedDataLocation = obj.GetAccpacSharedDataLocation(True)
                obj = Nothing
            Catch ex As Exception
                Return ""
            End Try
        End Get
    End Property

    ' IsADMINOn
    Public ReadOnly Property IsADMINOn As Boolean
        Get
            IsADMINOn = GetBridgeHelperBool("IsADMINON")
        End Get
    End Property

    ' IsOLAPOn
    Public ReadOnly Property IsOLAPOn As Boolean
        Get
            IsOLAPOn = GetBridgeHelperBool("IsOLAPON")
        End Get
    End Property

    ' IsGENIEOn
    Public ReadOnly Property IsGENIEOn As Boolean
        Get
            IsGENIEOn = GetBridgeHelperBool("IsGENIEOn")
        End Get
    End Property

    ' GetNotLicensed
    Public ReadOnly Property NotLicensed As Boolean
        Get
            NotLicensed = GetBridgeHelperBool("NotLicensed")
        End Get
    End Property

    ' GetReportViewerLicCount
    Public ReadOnly Property ReportViewerLicCount As Long
        Get
            ReportViewerLicCount = GetBridgeHelperInt("ReportViewerLicCount")
        End Get
    End Property

    ' GetReportManagerLicCount
    Public ReadOnly Property ReportManagerLicCount As Long
        Get
            ReportManagerLicCount = GetBridgeHelperInt("ReportManagerLicCount")
        End Get
    End Property

    Public Function IsAccpacUserAccpacAuthorisedForModule(AccpacUserID As String, AccpacSecurityResourceID As String, ThrowErrors As Boolean, MsgBoxErrors As Boolean) As Boolean
        Dim obj As Object = CreateObject("SAI_BRIDGE_HELPER.CHelper")
        ' All four arguments go straight to the COM method, so how the two error flags behave is
        ' decided there.
        IsAccpacUserAccpacAuthorisedForModule = obj.IsAccpacUserAccpacAuthorisedForModule(AccpacUserID, AccpacSecurityResourceID, ThrowErrors, MsgBoxErrors)
        obj = Nothing
    End Function

    Private Function GetBridgeHelperBool(propertyName As String) As Boolean
        Dim obj As Object = CreateObject("SAI_BRIDGE_HELPER.CHelper")
        ' CallByName reads the property by late binding, so the name string must match the COM
        ' property exactly. CBool then converts whatever value comes back.
        GetBridgeHelperBool = CBool(CallByName(obj, propertyName, CallType.Get))
        obj = Nothing
    End Function

    Private Function GetBridgeHelperInt(propertyName As String) As Long
        Dim obj As Object = CreateObject("SAI_BRIDGE_HELPER.CHelper")
        ' CInt narrows the value to Integer before it widens to Long, so a count outside Integer
        ' range throws OverflowException.
        GetBridgeHelperInt = CInt(CallByName(obj, propertyName, CallType.Get))
        obj = Nothing
    End Function

End Class
