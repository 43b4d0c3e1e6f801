' Stand-in for CleanCodeControls' SQL text box, which no registry here serves: a plain RichTextBox
' that keeps the highlighting settings the designer gives it and colours nothing.

Namespace Forms
    Public Class SqlServerSyntaxHilightTextBox
        Inherits RichTextBox

        Public Property AutoHilight As Boolean
        Public Property ExpandTab As Boolean
        Public Property ClosedCommentStartMark As String
        Public Property ClosedCommentEndMark As String
        Public Property EndOfLineCommentMark As String
        Public Property QuoteChars As String
        Public Property CommentColor As Color
        Public Property KeywordColor As Color
        Public Property QuotedColor As Color
        Public Property RefreshDelay As Integer
        Public Property TabSize As Integer
    End Class
End Namespace
