' Shows one of two HTML pages from the folder in mypath in an embedded Chromium browser, switching
' between them through the view flag that the two buttons set before reloading with updatePage.
Imports System.Windows
Imports CefSharp
Imports CefSharp.Wpf
Public Class BrowserTotalView

    Public Property view As Boolean = False
    Public Property mypath As String
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        myBrowser.MenuHandler = Nothing
    End Sub

    Private Sub MyBrowser_FrameLoadEnd(sender As Object, e As FrameLoadEndEventArgs)


    End Sub

    ''' <summary>
    ''' Picks the page by view: False gives path &amp; "/boxView.html" and True gives path &amp;
    ''' "/totalView.html"; assigning Address starts the load.
    ''' </summary>
    Sub updatePage(path As String)
        If view = False Then
            myBrowser.Address = path & "/boxView.html"
        Else
            myBrowser.Address = path & "/totalView.html"
        End If
    End Sub
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        view = False
        updatePage(mypath)
    End Sub

    Private Sub Button_Click_1(sender As Object, e As RoutedEventArgs)
        view = True
        updatePage(mypath)
    End Sub

    Private Sub executeJavascript(javascript As String)
        Dim frame As IFrame = myBrowser.GetMainFrame()
        ' When the main frame cannot run JavaScript yet, the script is dropped without error, and
        ' the returned task is not awaited.
        If myBrowser.CanExecuteJavascriptInMainFrame Then
            frame.EvaluateScriptAsync(javascript, "about:blank")
        End If
    End Sub
End Class
