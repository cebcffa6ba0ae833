' Data holders for quiz layout boxes. The base class carries size, border and background settings.
' InformationBox collects text and image containers, and the QuestionBox subclasses add question
' text, points and an answer form suited to each question type.
Imports System.Windows.Media
Public Class Boxes
    ''' <summary>
    ''' New boxes default to 337 by 508 until changed.
    ''' </summary>
    Public Property width As Double = 337
    Public Property height As Double = 508
    Public Property backgroundType As String
    Public Property MainBorderColor As String

    Public Property MainBorderBrush As Brush

    Public Property MainBorderRadius As Double

    Public Property MainBorderThickness As Double

    Public Property MainBorderBackgroundImage As ImageBrush

    Public Property MainBackColor As Brush


End Class
Public Class InformationBox
    Inherits Boxes
    Public Property absolute As Boolean = True
    ''' <summary>
    ''' Both lists exist from construction, so the Add methods never meet a null list.
    ''' </summary>
    Public Property TextContents As New List(Of InsertControls.TextContainer)
    Public Property ImageContents As New List(Of InsertControls.ImageContainer)
    Public Sub AddTextContent(content As InsertControls.TextContainer)
        TextContents.Add(content)
    End Sub
    Public Sub AddImageContent(content As InsertControls.ImageContainer)
        ImageContents.Add(content)
    End Sub
End Class
Public Class QuestionBox
    Inherits Boxes
    ''' <summary>
    ''' Untyped properties are Object, starting as an empty string and 1.
    ''' </summary>
    Public Property questionString = ""
    Public Property points = 1
End Class
Public Class TrueOrFalseBackEnd
    Inherits QuestionBox
    Public Property answerString = ""
End Class
Public Class MultipleChoiceBackEnd
    Inherits QuestionBox
    Public Property answerString = ""
    Public answer = ""
    Public choiceStringList As New List(Of String)
    ''' <summary>
    ''' The loop runs for i = 0 through 3, leaving four empty choices so that indexes 0 to 3 exist
    ''' at once.
    ''' </summary>
    Public Sub New()
        Dim i = 0
        Do Until i > 3
            choiceStringList.Add("")
            i += 1
        Loop

    End Sub
End Class

Public Class MultipleResponseBackend
    Inherits QuestionBox
    Public Property answerString = ""
    ''' <summary>
    ''' Pairs a choice's text with whether it is marked. Unlike the multiple-choice list,
    ''' choiceStringList starts empty.
    ''' </summary>
    Public Class response
        Public Sub New(cs As String, c As Boolean)
            choiceString = cs
            checked = c
        End Sub
        Public choiceString As String = ""
        Public checked As Boolean = False
    End Class
    Public choiceStringList As New List(Of response)
End Class

Public Class InputAnswerBackend
    Inherits QuestionBox
    Public Property answerString = ""
End Class
