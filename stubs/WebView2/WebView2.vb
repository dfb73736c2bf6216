' Stand-in for the WebView2 browser control (Microsoft.Web.WebView2.WinForms and .Core): the served
' package needs the Edge runtime and user32, which Mono lacks. It renders no page: it paints the
' address it shows (and of a local page, the addresses the page embeds), and raises
' NavigationCompleted after each navigation, IsSuccess when the target exists.
Imports System.ComponentModel

Namespace Microsoft.Web.WebView2.Core
    ''' <summary>
    ''' Fakes the browser control. Navigate records the address and lists the src values of a local
    ''' page for OnPaint to draw, then raises NavigationCompleted later on the UI thread.
    ''' </summary>
    Public Class CoreWebView2NavigationCompletedEventArgs
        Inherits EventArgs
        Public ReadOnly Property IsSuccess As Boolean

        Friend Sub New(isSuccess As Boolean)
            Me.IsSuccess = isSuccess
        End Sub
    End Class

    Public Class CoreWebView2
        Private ReadOnly host As Control
        Public ReadOnly Property Source As String = "about:blank"
        Friend Shown As String = ""
        Public Event NavigationCompleted As EventHandler(Of CoreWebView2NavigationCompletedEventArgs)

        Friend Sub New(host As Control)
            Me.host = host
        End Sub

        Public Sub Navigate(uri As String)
            _Source = uri
            host.Invalidate()
            Dim target As New Uri(uri)
            Dim exists = Not target.IsFile OrElse IO.File.Exists(target.LocalPath)
            Shown = uri
            If exists AndAlso target.IsFile Then
                For Each embedded As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(IO.File.ReadAllText(target.LocalPath), "src=""([^""]+)""")
                    Shown &= Environment.NewLine & embedded.Groups(1).Value
                Next
            End If
            host.BeginInvoke(New Action(Sub() RaiseEvent NavigationCompleted(Me, New CoreWebView2NavigationCompletedEventArgs(exists))))
        End Sub
    End Class
End Namespace

Namespace Microsoft.Web.WebView2.WinForms
    Public Class WebView2
        Inherits Control
        Implements ISupportInitialize

        Public Property AllowExternalDrop As Boolean
        Public Property CreationProperties As Object
        Public Property DefaultBackgroundColor As Color = Color.White
        Public Property ZoomFactor As Double = 1.0
        Public ReadOnly Property CoreWebView2 As Microsoft.Web.WebView2.Core.CoreWebView2

        ''' <summary>
        ''' Completes at once even without the Edge runtime, and ignores environment.
        ''' </summary>
        Public Function EnsureCoreWebView2Async(Optional environment As Object = Nothing) As Task
            If _CoreWebView2 Is Nothing Then _CoreWebView2 = New Microsoft.Web.WebView2.Core.CoreWebView2(Me)
            Return Task.FromResult(True)
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            e.Graphics.Clear(DefaultBackgroundColor)
            Dim address = If(_CoreWebView2 Is Nothing, "", _CoreWebView2.Shown)
            TextRenderer.DrawText(e.Graphics, address, Font, ClientRectangle, Color.Black, TextFormatFlags.WordBreak)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
