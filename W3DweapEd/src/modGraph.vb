Imports System.Drawing

Module modGraph

#Region " Global Vars "

  Friend Graph As DrawMaster = New DrawMaster

#End Region

#Region " Color Functions "

  Friend Function Negative(ByVal theColor As Color, Optional ByVal NeverZero As Boolean = False) As Color
    If NeverZero = True Then
      ' NeverZero subtracts from 256 instead of 255, so a channel of 255 becomes 1 rather than 0;
      ' a channel of 0 becomes 255, the largest a channel holds.
      Return Color.FromArgb(Math.Min(256 - theColor.R, 255), Math.Min(256 - theColor.G, 255), Math.Min(256 - theColor.B, 255))
    Else
      Return Color.FromArgb(255 - theColor.R, 255 - theColor.G, 255 - theColor.B)
    End If
  End Function

#End Region

End Module
