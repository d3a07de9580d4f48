Option Explicit On 
Imports Hazard.Worms3D

Module modW3DweapEd
    ' App Info
    Public Const ProgName As String = "Worms 3D Weapon Editor"
    Public Const ProgVer As String = "1.2"
    Public Const ProgBeta As Boolean = False
    ''' <summary>
    ''' Module-wide state: AddOption2 and UseBomblet read variable types, values and the separator
    ''' from WPack.
    ''' </summary>
    Friend WPack As New clsW3DPackage
    Friend WPackDefault As New clsW3DPackage

    Friend ActWeapon As String
    Friend OptionList As Panel


    Friend FrameMain As frmMain
    Public Const ControlHeight As Integer = 16
    Friend DrawingList As Boolean = False
    Public ReadOnly Property ProgramName() As String
        Get
            ' Joins name and version with a space, giving "Worms 3D Weapon Editor 1.2", which the
            ' About test expects.
            Return ProgName & " " & ProgVer
        End Get
    End Property

End Module
