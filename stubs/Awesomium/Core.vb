' Stand-in for the Awesomium.NET browser engine (Awesomium.Core): it starts no engine and renders
' nothing; it holds only what GooMUI calls.

Namespace Core

  Public Class WebConfig
  End Class

  Public Class WebPreferences
    Public Property Databases As Boolean
    Public Property Plugins As Boolean
    Public Property AllowInsecureContent As Boolean
  End Class

  Public Class WebSession
  End Class

  Public Class FrameEventArgs
    Inherits EventArgs
  End Class

  Public Module WebCore

    Public Sub Initialize(ByVal config As WebConfig)
    End Sub

    Public Sub Shutdown()
    End Sub

    Public Function CreateWebSession(ByVal dataPath As String, ByVal preferences As WebPreferences) As WebSession
      Return New WebSession
    End Function

  End Module

  Public Module Utilities

    Public Function ToUri(ByVal address As String) As Uri
      Return New Uri(address)
    End Function

  End Module

End Namespace
