' Tests a string against one or more Like patterns; Option Compare Text makes Like ignore case, so
' "ABC" matches "a*".
Option Compare Text

Public Class cStringCompare

   Public Shared Function myCompare(ByVal sString1 As String, ByVal sString2 As String) As Boolean


      ' "|" wins over ";": in "a*|b;c" the second pattern is "b;c", taken whole.
      If sString2.Contains("|") Then
         Dim msgStrings As String() = Split(sString2, "|")
         For Each msgString As String In msgStrings
            If sString1 Like msgString Then Return True
         Next
      ElseIf sString2.Contains(";") Then
         Dim msgStrings As String() = Split(sString2, ";")
         For Each msgString As String In msgStrings
            If sString1 Like msgString Then Return True
         Next
      Else
         Return sString1 Like sString2
      End If

      Return False
   End Function

End Class
