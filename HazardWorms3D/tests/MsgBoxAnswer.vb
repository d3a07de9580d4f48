''' <summary>
''' Answers the message boxes that the code under test shows, so that no run hangs: a timer,
''' started before the call, clicks the button named Answer on each box and keeps its caption and
''' text in Shown ("caption: text").
''' </summary>
Public Class MsgBoxAnswer
    Implements IDisposable

    Private WithEvents Ticker As New Timer With {.Interval = 50}
    Private ReadOnly Answer As String
    Private Answered As Form
    Public ReadOnly Shown As New List(Of String)

    Public Sub New(Optional ByVal Answer As String = "OK")
        Me.Answer = Answer
        Ticker.Start()
    End Sub

    Private Sub Ticker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Ticker.Tick
        For Each Box As Form In Application.OpenForms
            Dim TextField = Box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            If TextField Is Nothing Or Box Is Answered Then Continue For
            For Each Btn As Control In Box.Controls
                If Btn.Text = Answer Then
                    Answered = Box
                    Shown.Add(Box.Text & ": " & CStr(TextField.GetValue(Box)))
                    CType(Btn, Button).PerformClick()
                    Exit Sub
                End If
            Next
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ticker.Dispose()
    End Sub
End Class
