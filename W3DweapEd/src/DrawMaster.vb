' Wraps a WinForms control as a drawing surface: callers set TargetControl first, then PenColor
' and PenWidth, then call the draw methods. Every drawing method first asks noInit, which shows a
' message and makes the method return at once while no target is set. One pen and one brush are
' shared by all calls, and PenColor sets both, so outlines and fills match.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

''' <summary>
''' Draws straight onto the target control with a new Graphics object on each call, released when
''' the call ends. Nothing is kept, so anything the control paints later covers the drawing.
''' </summary>
Class DrawMaster

Private aTarget As Control
Private aAutoRedraw As Boolean
Private Pen As Pen = New Pen(Color.Black, 1)
Private Brush As SolidBrush = New SolidBrush(Color.Black)

#Region " Properties "

  Friend Property PenColor() As Color
    Get
      Return Pen.Color
    End Get
    Set(ByVal value As Color)
      Pen.Color = value
      Brush.Color = value
    End Set
  End Property

  Friend Property PenWidth() As Short
    Get
      ' Pen.Width is a Single, so the Short result is the width rounded to a whole number.
      Return Pen.Width
    End Get
    Set(ByVal value As Short)
      Pen.Width = value
    End Set
  End Property

  Friend Property BackgroundColor() As Color
    Get
      Return aTarget.BackColor
    End Get
    Set(ByVal value As Color)
      aTarget.BackColor = value
    End Set
  End Property

  Friend Property TargetControl() As Control
    Get
      Return aTarget
    End Get
    Set(ByVal value As Control)
      aTarget = value
    End Set
  End Property

  Friend Property AutoRedraw() As Boolean
    Get
      Return aAutoRedraw
    End Get
    Set(ByVal value As Boolean)
      ' aTarget is used without a check here, so TargetControl must be set before AutoRedraw.
      ' Suspending layout pauses only the control's layout logic.
      If value = True Then
        aTarget.ResumeLayout()
      Else
        aTarget.SuspendLayout()
      End If
      aAutoRedraw = value
    End Set
  End Property

#End Region

#Region " General Drawing "

  Friend Sub Clear()
    If noInit() Then Exit Sub

    Using G As Graphics = aTarget.CreateGraphics()
      ' Fills with the control's current BackColor, so a BackgroundColor set earlier shows here.
      G.Clear(aTarget.BackColor)
    End Using
  End Sub

  Friend Sub ForceRedraw()
    If noInit() Then Exit Sub

    Using G As Graphics = aTarget.CreateGraphics()
      G.Flush(FlushIntention.Sync)
    End Using
  End Sub

#End Region

#Region " Drawing Methods "

  Friend Sub DrawPoint(ByVal X As Single, ByVal Y As Single)
    If noInit() Then Exit Sub

    Using G As Graphics = aTarget.CreateGraphics()
      ' Graphics has no single-pixel call, so a point is a line one pixel long, from X to X + 1.
      G.DrawLine(Pen, X, Y, X + 1, Y)
    End Using
  End Sub

  Friend Sub DrawLine(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single)
    If noInit() Then Exit Sub

    Using G As Graphics = aTarget.CreateGraphics()
      G.DrawLine(Pen, X1, Y1, X2, Y2)
    End Using
  End Sub

  Friend Sub DrawCircle(ByVal X As Single, ByVal Y As Single, ByVal Width As Single, ByVal Height As Single, Optional ByVal Fill As Boolean = False)
    If noInit() Then Exit Sub

    Using G As Graphics = aTarget.CreateGraphics()
      If Fill = False Then
        ' X and Y are the centre. The bounding box starts half the size up and left, e.g. X = 50
        ' and Width = 20 give a left edge of 40.
        G.DrawEllipse(Pen, X - (Width / 2), Y - (Height / 2), Width, Height)
      Else
        G.FillEllipse(Brush, X - (Width / 2), Y - (Height / 2), Width, Height)
      End If
    End Using
  End Sub

  Friend Sub DrawBox(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, Optional ByVal Fill As Boolean = False)
    If noInit() Then Exit Sub

    Using G As Graphics = aTarget.CreateGraphics()
      If Fill = False Then
        ' DrawRectangle reads its last two arguments as width and height, so X2 and Y2 act as a
        ' size.
        G.DrawRectangle(Pen, X1, Y1, X2, Y2)
      Else
        G.FillRectangle(Brush, X1, Y1, X2, Y2)
      End If
    End Using
  End Sub

#End Region

#Region " Private Methods "

  Private Function noInit() As Boolean
    If aTarget Is Nothing Then
      ' Returns True after the message, so each calling method exits without drawing.
      MsgBox("Please initialize a TargetControl first!", MsgBoxStyle.Critical, "Drawing Error")
      Return True
    End If

    Return False
  End Function

#End Region

End Class
