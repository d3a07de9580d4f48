Imports System.Drawing

Module modGraph

#Region " Global Vars "

  Friend Graph As DrawMaster = New DrawMaster

#End Region

#Region " Color Functions "

  Friend Function Negative(ByVal theColor As Color, Optional ByVal NeverZero As Boolean = False) As Color
    If NeverZero = True Then
      ' NeverZero subtracts from 256 instead of 255, so a channel of 255 becomes 1 rather than 0.
      Return Color.FromArgb(256 - theColor.R, 256 - theColor.G, 256 - theColor.B)
    Else
      Return Color.FromArgb(255 - theColor.R, 255 - theColor.G, 255 - theColor.B)
    End If
  End Function

#End Region

End Module
