' Helpers that fit text into a width. They measure text on a throwaway 1×1 bitmap and then either
' shrink the font or cut the text until it fits.
Imports System.Drawing
Module ModFun
    Public Function GetWordWidth(ByVal TheWord As String, ByVal TheFont As Font) As Integer
        Dim Result As Integer = 0
        Using newbmp As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(newbmp)
            ' The measurement is trimmed by 0.18 of the font size and rounded to an Integer, so
            ' 50.0 wide at size 10 gives 48.
            Result = g.MeasureString(TheWord, TheFont).Width - TheFont.Size * 0.18F
        End Using
        Return Result
    End Function
    Public Function GetWordHeight(ByVal TheFont As Font) As Integer
        Return TheFont.Size * 1.3F
    End Function
    Public Function GetSmallFont(ByVal TheWord As String, ByVal TheFont As Font, ByVal TheWidth As Integer) As Font
        Dim NewFontSize As Single = TheFont.Size
        Using newbmp As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(newbmp)
            Dim NewFont As New Font(TheFont.FontFamily, NewFontSize)
            Do While GetWordWidth(TheWord, NewFont) > TheWidth And NewFontSize > 4
                NewFontSize -= 0.1
                NewFont.Dispose()
                NewFont = New Font(TheFont.FontFamily, NewFontSize)
            Loop
            NewFont.Dispose()
        End Using
        ' The size drops in 0.1 steps until the text fits or the size falls to 4 or below. Only
        ' the family and size are kept, and the caller owns the returned Font.
        Return New Font(TheFont.FontFamily, NewFontSize)
    End Function
    Public Function GetSmallWord(ByVal TheWord As String, ByVal TheFont As Font, ByVal TheWidth As Integer) As String
        Dim NewWord As String = TheWord
        Dim MidWord As String
        Using newbmp As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(newbmp)
            MidWord = TheWord
            ' The loop ends when the text fits or only "..." is left, so text that already fits is
            ' returned unchanged.
            Do While GetWordWidth(NewWord, TheFont) > TheWidth And NewWord <> "..."
                MidWord = MidWord.Substring(0, Len(MidWord) - 1)
                NewWord = MidWord & "..."
            Loop
        End Using
        Return NewWord
    End Function
End Module
