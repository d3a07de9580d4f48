Module modString

#Region " Global Vars and Constants "

  '' line break between the lines of a text
  Friend Const ZUB As String = vbCrLf

#End Region

#Region " String Functions "

  '' adds Line to Text, after a line break unless Text is empty or NoBreak is set
  Friend Sub AddTextLine(ByRef Text As String, ByVal Line As String, Optional ByVal NoBreak As Boolean = False)
    If Text <> "" And NoBreak = False Then Text = Text & ZUB
    Text = Text & Line
  End Sub

  '' the first Length characters; a negative Length cuts -Length characters off the end
  Friend Function MidLeft(ByVal Text As String, ByVal Length As Integer) As String
    If Length < 0 Then Length = Len(Text) + Length
    Return Left(Text, Math.Max(Length, 0))
  End Function

  '' the last Length characters; a negative Length cuts -Length characters off the start
  Friend Function MidRight(ByVal Text As String, ByVal Length As Integer) As String
    If Length < 0 Then Length = Len(Text) + Length
    Return Right(Text, Math.Max(Length, 0))
  End Function

  '' the characters from StartPos to EndPos, both included
  Friend Function Mid2(ByVal Text As String, ByVal StartPos As Integer, ByVal EndPos As Integer) As String
    Return Mid(Text, StartPos, Math.Max(EndPos - StartPos + 1, 0))
  End Function

  '' position of the last Find in Text, 0 if there is none
  Friend Function GetLast(ByVal Text As String, ByVal Find As String) As Integer
    Return InStrRev(Text, Find)
  End Function

  '' the text between the StartNum-th StartText and the EndNum-th EndText behind it, "" if not there
  Friend Function GetContent(ByVal Text As String, ByVal StartText As String, ByVal EndText As String, ByVal StartNum As Integer, ByVal EndNum As Integer) As String
    Dim sPos As Integer = 0
    Dim ePos As Integer
    Dim i As Integer

    For i = 1 To StartNum
      sPos = InStr(sPos + 1, Text, StartText)
      If sPos = 0 Then Return ""
    Next i
    sPos = sPos + Len(StartText)
    ePos = sPos - 1
    For i = 1 To EndNum
      ePos = InStr(ePos + 1, Text, EndText)
      If ePos = 0 Then Return ""
    Next i

    Return Mid2(Text, sPos, ePos - 1)
  End Function

#End Region

End Module
