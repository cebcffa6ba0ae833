' Provides a nested Canvas that covers a given parent canvas from its top-left corner on a black
' background.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class QuestionBoxFrontEnd

    Public Class QuestionBoxTrueOrFalseFrontEnd
        Inherits Canvas
        Property _parent As Canvas
        Public Sub New(targetParent As Canvas)
            _parent = targetParent
            ' Size is copied once, so later parent resizes are not followed.
            Me.Width = _parent.Width
            Me.Height = _parent.Height
            Canvas.SetLeft(Me, 0) : Canvas.SetTop(Me, 0)
            Me.Background = Brushes.Black
        End Sub
    End Class
End Class
