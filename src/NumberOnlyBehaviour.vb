' Declares an empty public class with no members or behavior.
Imports System.Windows
Imports System.Windows.Controls

Public Class NumberOnlyBehaviour

End Class
