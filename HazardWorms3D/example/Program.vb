''' <summary>
''' An example caller of the library: loads the archive named on the command line, prints it as
''' XML, fills a TreeView with it (the simple view, then the Complex one) and prints the value named
''' on the command line.
''' </summary>
Module Program
    Private WithEvents Pack As New clsW3DPackage
    Private Editable As Integer

    Sub Main(ByVal Args() As String)
        If Args.Length < 2 Then
            Console.WriteLine("usage: XomExample.exe <archive.xom> <Container->Property>")
            Return
        End If
        If Not Pack.Load(Args(0)) Then Return
        Console.WriteLine(Pack.ToXML())

        Dim Tree As New TreeView
        Pack.ToTreeNodes(Tree.Nodes)
        Console.WriteLine("Simple view: " & Tree.Nodes.Count & " nodes at the top, " & Editable & " editable values")
        Editable = 0
        Pack.ToTreeNodes(Tree.Nodes, True)
        Console.WriteLine("Complex view: " & Tree.Nodes(0).Text & " at the top, " & Editable & " editable values")

        Console.WriteLine(Args(1) & " = " & Pack(Args(1)))
    End Sub

    ' Raised for each node whose Tag names an editable value, such as "O:13->WormDamageRadius".
    Private Sub Pack_CheckSelection(ByVal theNode As TreeNode) Handles Pack.CheckSelection
        Editable += 1
    End Sub
End Module
