' Passes RTF through a temporary Windows Forms RichTextBox and returns the RTF that control writes
' back, then disposes the control.
Imports System.Windows
Imports System.Windows.Forms

Public Class FormatChanger
    Public Function changeFormat(oldRtf As String)
        Dim strNewFormat As String = ""

        Dim target_rtb_for_change As RichTextBox = New RichTextBox
        target_rtb_for_change.Rtf = oldRtf
        strNewFormat = target_rtb_for_change.Rtf
        target_rtb_for_change.Dispose()


        Return strNewFormat
    End Function
End Class
