<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Helpers
    ''' <summary>
    ''' Closes the last main window, whose FormClosed saves the config, and opens a new one over a
    ''' fresh catalogue that includes ExtFabs.csv. freshConfig drops the saved config first.
    ''' </summary>
    Function NewMain(Optional ByVal freshConfig As Boolean = True) As frmMain
        If MainForm IsNot Nothing AndAlso Not MainForm.IsDisposed Then
            Changed = False
            MainForm.Close()
        End If
        If freshConfig Then IO.File.Delete(AppPath & "ComplexPlanner.cfg")
        IO.File.WriteAllText(AppPath & "ExtFabs.csv", "# extra buildings" & vbCrLf & _
            "2001,Trading Post,Торговый пост,6,20,900000,0,,,,Goner temple,Храм гонеров," & vbCrLf & _
            "2002,Teladi Solar Plant,Солнечная станция Телади,5,12,860000,1,0:01:00,2013;150;15000,2053;1;300,Teladi shipyard,Теладийская верфь,1" & vbCrLf, _
            Text.Encoding.GetEncoding(1251))
        DB.Tables.Clear()
        CurComplex = Nothing
        cFileName = ""
        Dim f As New frmMain
        f.Show()
        Return f
    End Function

    Function Catalogue(ByVal f As frmMain) As frmBrowse
        f.mnuAddFactory.PerformClick()
        Return f.OwnedForms(0)
    End Function

    Function FindNode(ByVal nodes As TreeNodeCollection, ByVal id As Integer) As TreeNode
        For Each n As TreeNode In nodes
            If TypeOf n.Tag Is MyTag AndAlso CType(n.Tag, MyTag).index = id Then Return n
            Dim found As TreeNode = FindNode(n.Nodes, id)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Picks a factory in the catalogue and presses its Add button, as the user does.
    ''' </summary>
    Sub AddFromCatalogue(ByVal f As frmMain, ByVal id As Integer, Optional ByVal count As Integer = 1)
        Dim b As frmBrowse = Catalogue(f)
        b.CNT.Value = count
        b.TV.SelectedNode = FindNode(b.TV.Nodes, id)
        b.cmdAdd.PerformClick()
    End Sub

    Function TreeText(ByVal nodes As TreeNodeCollection) As String
        Dim s As String = ""
        For Each n As TreeNode In nodes
            s &= n.Text & "(" & TreeText(n.Nodes) & ")"
        Next
        Return s
    End Function

    Function Current() As Complex
        Return Complexes.GetComplex(CType(CurComplex.Tag, MyTag).index)
    End Function

    ''' <summary>
    ''' Enters a value in the row of the property grid with the given label, as the user does.
    ''' </summary>
    Sub EditInGrid(ByVal f As frmMain, ByVal label As String, ByVal value As String)
        Dim item As GridItem = f.PG.SelectedGridItem
        Do While item.Parent IsNot Nothing
            item = item.Parent
        Loop
        item = FindItem(item, label)
        item.GetType.GetMethod("SetValue").Invoke(item, New Object() {value, Nothing})
    End Sub

    Private Function FindItem(ByVal item As GridItem, ByVal label As String) As GridItem
        If item.Label = label Then Return item
        For Each child As GridItem In item.GridItems
            Dim found As GridItem = FindItem(child, label)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function
End Module
