''' <summary>
''' Reads the BIC settings from the accounting program's out-of-process COM server: the Express
''' server or the Partner one, as IsPastelExpressBICProduct says. A server that is not registered
''' makes CreateObject throw, which the callers take as not installed.
''' </summary>
Public Class PastelBICHelper

  Private mblnIsPastelExpressBICProduct As Boolean = False

  Public Property IsPastelExpressBICProduct() As Boolean
    Get
      Return mblnIsPastelExpressBICProduct
    End Get
    Set(ByVal Value As Boolean)
      mblnIsPastelExpressBICProduct = Value
    End Set
  End Property

  Private Function BICServer() As Object
    If mblnIsPastelExpressBICProduct Then
      BICServer = CreateObject("PastelBIC.ExpressServer")
    Else
      BICServer = CreateObject("PastelBIC.PartnerServer")
    End If
  End Function

  Public Function PastelServerID() As String
    PastelServerID = BICServer().PastelServerID()
  End Function

  Public Function IsBICStandardRegistered() As Boolean
    IsBICStandardRegistered = BICServer().IsBICStandardRegistered()
  End Function

  Public Function IsBICAdvancedRegistered() As Boolean
    IsBICAdvancedRegistered = BICServer().IsBICAdvancedRegistered()
  End Function

End Class
