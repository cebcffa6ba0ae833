' Stand-in for the CefSharp.Wpf Chromium renderer, which no registry here serves. It holds only
' the members MARK APP uses and hands each page to WPF's own WebBrowser control.
Imports System.Windows.Controls
Imports System.Windows.Navigation

Namespace CefSharp
    Public Class FrameLoadEndEventArgs
        Inherits EventArgs
    End Class

    Public Interface IFrame
        Function EvaluateScriptAsync(script As String, scriptUrl As String) As Task(Of Object)
    End Interface
End Namespace

Namespace CefSharp.Wpf
    Public Class ChromiumWebBrowser
        Inherits ContentControl
        Implements IFrame
        Private ReadOnly browser As New WebBrowser()
        Private _address As String
        ''' <summary>Not used by this stand-in; kept so callers can clear it.</summary>
        Public Property MenuHandler As Object
        ''' <summary>Raised once a page has loaded.</summary>
        Public Event FrameLoadEnd As EventHandler(Of FrameLoadEndEventArgs)

        Public Sub New()
            Content = browser
            AddHandler browser.LoadCompleted, Sub(s As Object, e As NavigationEventArgs) RaiseEvent FrameLoadEnd(Me, New FrameLoadEndEventArgs())
        End Sub

        ''' <summary>Setting it shows that page, a file path or a URL.</summary>
        Public Property Address As String
            Get
                Return _address
            End Get
            Set(value As String)
                _address = value
                browser.Navigate(New Uri(value))
            End Set
        End Property

        Public ReadOnly Property CanExecuteJavascriptInMainFrame As Boolean
            Get
                Return browser.Document IsNot Nothing
            End Get
        End Property

        ''' <summary>The one page this stand-in shows is its main frame.</summary>
        Public Function GetMainFrame() As IFrame
            Return Me
        End Function

        ''' <summary>Runs the script through the page's own eval and hands back its value.</summary>
        Public Function EvaluateScriptAsync(script As String, scriptUrl As String) As Task(Of Object) Implements IFrame.EvaluateScriptAsync
            Return Task.FromResult(browser.InvokeScript("eval", script))
        End Function
    End Class
End Namespace
