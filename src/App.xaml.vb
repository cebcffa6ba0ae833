' Shuffles a list of strings by drawing random items one at a time from a working copy, and gives
' the application class access to its own assembly information.
Imports System.Windows
Public Class ListRandomizer
    Public target_list As List(Of String)
    Public ruin_list As New List(Of String)
    Private newlist As New List(Of String)
    Sub New(l As List(Of String))
        target_list = l
        For Each value In l
            ruin_list.Add(value)
        Next
    End Sub
    Function randomize()
        Try
            ' Each call starts from the whole input again.
            ruin_list = New List(Of String)(target_list)
            newlist = New List(Of String)

            For i = 0 To target_list.Count - 1
                ' Rnd returns a value from 0 up to but not including 1, so Int of Count times it
                ' is an index from 0 to Count-1; with 3 items left and Rnd 0.7 this picks Int(2.1)
                ' = 2.
                Dim candidate As Single = Int(ruin_list.Count * Rnd())
                Console.WriteLine(candidate)
                newlist.Add(ruin_list(candidate))
                ' Removing the drawn item means no item is picked twice and the range shrinks by
                ' one on each pass.
                ruin_list.RemoveAt(candidate)
            Next


            Return newlist
        Catch ex As Exception
            ' On any exception the unshuffled input list itself is returned.
            Return target_list
        End Try
    End Function

End Class
Partial Public Class Application

    Friend ReadOnly Property Info As ApplicationServices.AssemblyInfo
        <DebuggerHidden()>
        Get
            Return New ApplicationServices.AssemblyInfo(Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

End Class
