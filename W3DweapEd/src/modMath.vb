Imports System.Math

Module modMath

#Region " Global Vars und Konstanten "

#End Region

#Region " Calculate Function's "

  Friend Function Random(ByRef Min As Object, ByRef Max As Object) As Object
    ' Returns a whole number from Min to Max inclusive. With 1 and 100, Rnd in [0,1) times 100,
    ' plus 1, floored, gives 1 to 100.
    Return Int((((Max - Min) + 1) * Rnd()) + Min)
  End Function

  '' Percentage is between 0 and 100
  Friend Function isRandom(Optional ByRef Percentage As Short = 50) As Boolean
    If Percentage < 0 Then Percentage = 0
    If Percentage > 100 Then Percentage = 100

    Dim aValue As Short

    aValue = Random(1, 100)
    If aValue > Percentage Then Return False
    If aValue <= Percentage Then Return True
  End Function

  ''' <summary>
  ''' Returns Number raised to 1/aWurzel. After an error message the result is 0. Example:
  ''' Wurzel(27, 3) = 3.
  ''' </summary>
  Friend Function Wurzel(ByVal Number As Double, ByVal aWurzel As Double) As Double
    If aWurzel = 0 Then
      MsgBox("Root is Zero!", MsgBoxStyle.Critical, "Root Calculation Error")
      Exit Function
    End If

    Select Case Sign(Number)
      Case 0
        Select Case Sign(aWurzel)
          Case -1 : MsgBox("Root Calculation Error!", MsgBoxStyle.Critical, "Root Calculation Error")
          Case 1 : Return 0
        End Select

      Case 1 : Return Pow(Abs(Number), 1 / aWurzel)

      Case -1
        ' A negative Number with an odd root gives a negative root: Wurzel(-8, 3) = -2. An even
        ' root, positive or negative, shows an error and returns 0.
        If aWurzel > 0 Then
          Dim unevenNumber As Long = 0
          ' The root is rounded to a whole number before the parity test, so 3.4 counts as odd.
          unevenNumber = Abs(aWurzel) And 1
          If unevenNumber <= 1 And unevenNumber >= 0 Then
            Select unevenNumber
              Case 0 : MsgBox("Root Calculation Error!", MsgBoxStyle.Critical, "Root Calculation Error")
              Case 1 : Return -Pow(Abs(Number), 1 / aWurzel)
            End Select
          End If
        Else
          If (Abs(aWurzel) And 1) = 0 Then MsgBox("Root Calculation Error!", MsgBoxStyle.Critical, "Root Calculation Error") : Exit Function
          Return -Pow(Abs(Number), 1 / aWurzel)
        End If
    End Select
  End Function

  '' Works max. with values larger than typeOf(Long), so not for Currency Values
  Friend Function isBase2(ByVal Value As Long) As Boolean
    ' A power of two has a whole base-2 log: 8 gives 3.
    If Log(Value, 2) Mod 1 = 0 Or (Value <= 2 And Value >= 1) Then Return True Else Return False
  End Function

#End Region

#Region " Normalize Decimals "

  '' Call these methods on String values for decimal separator conversion

  '' Convert from German Decimal (,) to Point Decimal (.)
  Friend Function DecPoint(ByVal SrcText As String) As String
    Return setDecimal(SrcText, ".", ",")
  End Function

  '' Convert from Point Decimal (.) to German Decimal (,)
  Friend Function DecComma(ByVal SrcText As String) As String
    Return setDecimal(SrcText, ",", ".")
  End Function

  '' Convert from Point Decimal (.) to Local Decimal (German: (,) English: (.))
  Friend Function DecLocal(ByVal SrcText As String) As String
    Return setDecimal(SrcText, getDecimal(), ".")
  End Function

  '' Set text's decimal separator to the specified one
  Friend Function setDecimal(ByVal SrcText As String, ByVal NewDec As String, Optional ByVal OldDec As String = "") As String
    Dim pos As Integer
    Dim Text2 As String

    If OldDec = "" Then OldDec = getDecimal
    
    pos = InStr(SrcText, OldDec)
    If NewDec <> OldDec And pos > 0 Then
      Text2 = Mid(SrcText, pos + 1)
      SrcText = Mid(SrcText, 1, pos - 1) & NewDec & Text2
    End If

    Return SrcText
  End Function

  '' OS local Decimal Separator
  Friend Function getDecimal() As String
    Dim aWert As String

    ' Converting 1.5 to a String uses the current culture, so the second character is the local
    ' separator: "1,5" gives ",".
    aWert = 1.5
    Return Mid(aWert, 2, 1)
  End Function

#End Region

End Module
