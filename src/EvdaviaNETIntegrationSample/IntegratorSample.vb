''' <summary>
''' Ties the integration together: the connection type is fixed to SQL, and each property returns
''' one of the sample classes for licensing, repository, white labelling, feature support (through
''' FeautrueSupport, spelled as it stands) and application events. Every getter builds a new object
''' on each read, so no state is shared between reads, and a caller that needs one object must keep
''' its own reference.
''' </summary>
Public Class IntegratorSample
  Inherits Base

  Public Overrides ReadOnly Property DatabaseSystemType() As Types.eConnectionTypes
    Get
      Return Types.eConnectionTypes.SQL
    End Get
  End Property

  Public Overrides ReadOnly Property Licensing() As Interfaces.ILicensor
    Get
      Return New BILicensing
    End Get
  End Property
  Public Overrides ReadOnly Property Repository() As Interfaces.IRepository
    Get
      Return New BIRepository
    End Get
  End Property

  Public Overrides ReadOnly Property WhiteLabelling() As Interfaces.IWhiteLabelling
    Get
      Return New BIWhiteLabelling
    End Get
  End Property

  Public Overrides ReadOnly Property FeautrueSupport() As Interfaces.IFeatureSupport
    Get
      Return New BIFeatureSupport
    End Get
  End Property

  'Get Your Events Handlers here
  Public Overrides ReadOnly Property AppEvents() As Interfaces.IEvdaviaEvents
    Get
      Return New BIApplicationEvents
    End Get
  End Property


End Class
