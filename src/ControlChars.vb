Option Strict On
Option Explicit On

' Stands before Microsoft.VisualBasic.ControlChars, which has no Esc.
Public NotInheritable Class ControlChars
    Public Const Cr As Char = ChrW(13)
    Public Const Lf As Char = ChrW(10)
    Public Const Esc As Char = ChrW(27)
End Class
