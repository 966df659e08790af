' Stand-in for the Awesomium.NET browser engine (Awesomium.Windows.Controls): the control renders
' no web page; it shows the address it was given as plain text.

Namespace Windows.Controls

  Public Class WebControl
    Inherits System.Windows.Controls.ContentControl

    Private _source As Uri

    Public Event LoadingFrameComplete(ByVal sender As Object, ByVal e As Core.FrameEventArgs)

    Public Property WebSession As Core.WebSession

    Public Property Zoom As Integer

    ''' <summary>
    ''' Shows the address, then raises LoadingFrameComplete once the dispatcher gets to it, as a page
    ''' that finished loading would.
    ''' </summary>
    Public Property Source As Uri
      Get
        Return _source
      End Get
      Set(ByVal value As Uri)
        _source = value
        Content = value.ToString()
        Dispatcher.InvokeAsync(Sub() RaiseEvent LoadingFrameComplete(Me, New Core.FrameEventArgs))
      End Set
    End Property

  End Class

End Namespace
