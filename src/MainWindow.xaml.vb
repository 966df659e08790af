' Hosts an embedded web browser control in a WPF window and adds Settings and About entries to the
' window's system menu. When the window loads, it inserts those menu items and hooks the native
' message loop, and WndProc routes their commands to the settings panel or an About box. The
' constructor sets up the web core, a disk-cached session and the start page. User choices persist
' through My.Settings, and each frame load reapplies the saved zoom and margin. The browser and
' the settings panel share one grid and are never visible together.
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Interop
Imports System.IO
Imports Awesomium.Windows.Controls
Imports Awesomium.Core

Public Class MainWindow

  Public Const WM_SYSCOMMAND As Integer = 274
  Public Const MF_SEPARATOR As Integer = 2048
  Public Const MF_BYPOSITION As Integer = 1024
  Public Const MF_STRING As Integer = &H0

  Public Const _SettingsSysMenuID As Integer = 1000
  Public Const _AboutSysMenuID As Integer = 1001

  <CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2006:UseSafeHandleToEncapsulateNativeResources")> _
  <DllImport("user32.dll")> _
  Private Shared Function GetSystemMenu(ByVal hWnd As IntPtr, ByVal bRevert As Boolean) As IntPtr
  End Function

  <DllImport("user32.dll")> _
  Private Shared Function InsertMenu(ByVal hMenu As IntPtr, ByVal wPosition As Integer, ByVal wFlags As Integer, ByVal wIDNewItem As Integer, ByVal lpNewItem As String) As Boolean
  End Function

  Public ReadOnly Property Handle() As IntPtr
    Get
      Return New WindowInteropHelper(Me).Handle
    End Get
  End Property

  Private Sub MainWindow_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
    ' Runs on Loaded because the native handle that GetSystemMenu and the hook need is valid only
    ' once the window exists; False returns the live menu for editing.
    Dim hMenu As IntPtr = GetSystemMenu(Me.Handle, False)

    ' Positions 5 to 7 are filled in order, so the separator comes first and the two new items
    ' follow it.
    InsertMenu(hMenu, 5, MF_BYPOSITION Or MF_SEPARATOR, 0, String.Empty)
    InsertMenu(hMenu, 6, MF_BYPOSITION, _SettingsSysMenuID, "Settings...")
    InsertMenu(hMenu, 7, MF_BYPOSITION, _AboutSysMenuID, "About...")

    Dim src As HwndSource = HwndSource.FromHwnd(New WindowInteropHelper(Me).Handle)
    src.AddHook(New HwndSourceHook(AddressOf WndProc))
  End Sub

  Private Function WndProc(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr, _
     ByRef handled As Boolean) As IntPtr
    ' Any other message, or any other command id, leaves handled False so normal processing goes
    ' on; the returned zero counts only when handled is set.
    If msg = WM_SYSCOMMAND Then
      Select Case wParam.ToInt32()
        Case _SettingsSysMenuID
          ShowSettings()
          handled = True
        Case _AboutSysMenuID
          MessageBox.Show("GooMUI v 1.0 - by Dev_K" + vbCrLf + vbCrLf + "http://goomui.example", "About", MessageBoxButton.OK, MessageBoxImage.None)
          handled = True
      End Select
    End If
    Return IntPtr.Zero
  End Function

  Private ReadOnly Property ExecutableDirectory() As String
    Get
      Dim fullLoc As String = Reflection.Assembly.GetExecutingAssembly.Location
      ' Cuts the path at its last backslash, dropping the executable's file name, so the cache
      ' folder sits beside the executable.
      ExecutableDirectory = fullLoc.Substring(0, fullLoc.LastIndexOf("\"))
    End Get
  End Property
  Private Property MyWebControl() As WebControl
  Private Property MySettingsControl() As Control
  Private ReadOnly Property MarginOffset As Integer
    Get
      ' For example, a saved zoom of 100 gives -26, 75 gives -20 and 150 gives -35.
      Select Case My.Settings.Zoom
        Case 100
          Return -26
        Case Is < 100
          Return -20
        Case Else
          Return -35
      End Select
    End Get
  End Property
  ''' <summary>
  ''' Ensures the window size is applied only on the first completed frame load.
  ''' </summary>
  Private Property RenderedOnce As Boolean = False

  Public Sub New()
    InitializeComponent()
    AddHandler Loaded, AddressOf MainWindow_Loaded
    MySettingsControl = gbSettings

    Title = "GooMUI"

    comboStart.SelectedIndex = My.Settings.StartPage

    cbRememberSize.IsChecked = My.Settings.RememberSize

    ' The cache folder is created before the session that uses it is made.
    If Not Directory.Exists(ExecutableDirectory & "\cache") Then
      Directory.CreateDirectory(ExecutableDirectory & "\cache")
    End If
    ' The web core is initialized before any WebControl or session is created.
    WebCore.Initialize(New WebConfig)

    MyWebControl = New WebControl

    Dim settings As New WebPreferences With {.Databases = True, .Plugins = True, .AllowInsecureContent = False}

    MyWebControl.WebSession = WebCore.CreateWebSession(ExecutableDirectory & "\cache", settings)

    gridMain.Children.Add(MyWebControl)

    ' Maps the saved zoom to a combo index: exactly 100 gives 1, anything below gives 0, anything
    ' above gives 2.
    comboZoom.SelectedIndex = If(My.Settings.Zoom = 100, 1, If(My.Settings.Zoom < 100, 0, 2))
    ' The Tag of the selected start item supplies the first address to load.
    MyWebControl.Source = Utilities.ToUri(CType(comboStart.SelectedItem, ComboBoxItem).Tag)

    ' Runs on every completed frame load and reapplies the zoom each time; the window size only once.
    AddHandler MyWebControl.LoadingFrameComplete, AddressOf MyWebControl_LoadingFrameComplete
    HideSettings()
  End Sub

  Private Sub Window_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
    ' The current size is saved whether or not RememberSize is set; it is used on the next run
    ' only if that flag is on.
    My.Settings.LastHeight = Me.ActualHeight
    My.Settings.LastWidth = Me.ActualWidth
    My.Settings.Save()
    ' Runs after the settings are saved, so the web core is the last thing shut down.
    WebCore.Shutdown()
  End Sub

  Private Sub cbRememberSize_Click(sender As Object, e As RoutedEventArgs)
    My.Settings.RememberSize = cbRememberSize.IsChecked.Value
    My.Settings.LastHeight = Me.ActualHeight
    My.Settings.LastWidth = Me.ActualWidth
    My.Settings.Save()
  End Sub

  Private Sub comboStart_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
    My.Settings.StartPage = comboStart.SelectedIndex
    My.Settings.Save()
  End Sub

  Private Sub comboZoom_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
    Dim zoomvalue As String = CType(comboZoom.SelectedItem, ComboBoxItem).Tag
    ' The item's Tag has to be an integer string, or Parse throws.
    My.Settings.Zoom = Integer.Parse(zoomvalue)
    My.Settings.Save()
    MyWebControl.Zoom = My.Settings.Zoom
    ' The margin comes from MarginOffset, which reads the zoom that was just saved.
    MyWebControl.Margin = New System.Windows.Thickness(0, MarginOffset, 0, 0)
  End Sub

  Private Sub saveSettings_Click(sender As Object, e As RoutedEventArgs)
    HideSettings()
  End Sub
  Private Sub ShowSettings()
    MyWebControl.Visibility = Visibility.Hidden
    MySettingsControl.Visibility = Visibility.Visible
  End Sub
  Private Sub HideSettings()
    MyWebControl.Visibility = Visibility.Visible
    MySettingsControl.Visibility = Visibility.Hidden
  End Sub

  Private Sub MyWebControl_LoadingFrameComplete(sender As Object, e As Awesomium.Core.FrameEventArgs)
    MyWebControl.Zoom = My.Settings.Zoom
    MyWebControl.Margin = New System.Windows.Thickness(0, MarginOffset, 0, 0)
    If RenderedOnce Then Return
    RenderedOnce = True
    ' A saved size is used only when both of its dimensions are positive; otherwise a default of
    ' 1000 by 750 applies.
    If My.Settings.RememberSize AndAlso My.Settings.LastWidth > 0 AndAlso My.Settings.LastHeight > 0 Then
      Me.Width = My.Settings.LastWidth
      Me.Height = My.Settings.LastHeight
    Else
      Me.Width = 1000
      Me.Height = 750
    End If
  End Sub

End Class
