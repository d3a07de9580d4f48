Module modWormsPackage
    ''' <summary>
    ''' Separates the container name from the property name in variable names.
    ''' </summary>
    Public Const ClassSep As String = "->"
    Public HRefNames() As String = {"href"}
    Public CoordNames() As String = {"x", "y", "z"}
    Public ColorNames() As String = {"r", "g", "b", "a"}
    ''' <summary>
    ''' Shared by all packages in the process.
    ''' </summary>
    Public Unsaved As Boolean = False

    Public Enum ByteIdentType
        bNone = 0
        bByte = 1
        bShort = 2
        bInteger = 3
        bUInteger = 4
        bFloat = 5
        bString = 6
        bVarNum = 7
        bBoolean = 8
        bBoolBig = 9
    End Enum
    Public Structure aByteIdent
        Public Name As String
        Public Position As Integer
        Public Type As ByteIdentType
        Public isFixed As Boolean
        Public ValueNum As Integer          'Wert welcher vor dem StructObject abgriefbar ist
        Public ValueNames() As String
        Public Requirement As String   'Abhängigkeit bei dynamischen Datensätzen erkennen bzw. treffen
    End Structure
    Friend Structure aSTRS
        Friend Text As String                           'contains the Text stored at this position
        ''' <summary>
        ''' Pos is added to StrStartPos before use, so it counts from the start of the string data,
        ''' not the file.
        ''' </summary>
        Friend Pos As Integer                           'absolute position where this string starts (beginning at 0)
        Friend OldLen As Integer                        'last known length of the string
    End Structure

End Module
