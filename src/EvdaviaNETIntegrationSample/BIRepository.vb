''' <summary>
''' Places the repository in a fixed subfolder of the current user's local application data folder.
''' MetaDataCAB and TemplatesCAB return the base class values unchanged.
''' </summary>
Public Class BIRepository
  Inherits Base.MyRepository

  Public Overrides ReadOnly Property Path() As String
    Get
      Return Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) + "\Evdavia (Pty) Ltd\Integration SDK\SampleBIMetadata"
    End Get
  End Property

  Public Overrides ReadOnly Property MetaDataCAB() As String
    Get
      Return MyBase.MetaDataCAB
    End Get
  End Property

  Public Overrides ReadOnly Property TemplatesCAB() As String
    Get
      Return MyBase.TemplatesCAB
    End Get
  End Property


End Class
