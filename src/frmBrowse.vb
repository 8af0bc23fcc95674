''' <summary>
''' A browser window that lists factories from the first table of DB in a tree, grouped under one
''' node per race, and lets the user pick one. On load, each row becomes a node with a price label
''' and a tooltip of cycle, product, resource and notoriety data. Rows whose ID is above 2000 go
''' under matching race groups inside a separate "Nonstandard" branch. RefreshLng rebuilds every
''' label and tooltip in the current language, and the add button or a double-click raises the
''' shared AddFactory event with the chosen factory and a count. The window's size and position are
''' written back to CFG.
''' </summary>
Public Class frmBrowse
    Public Shared Event AddFactory(ByVal id As Int32, ByVal count As Int32)
    ''' <summary>
    ''' Stays True until Load has applied the stored size and location, so the resize and move
    ''' events raised by that setup do not write back to CFG.
    ''' </summary>
    Private fLoad As Boolean = True
    Private a As New TreeNode(IIf(CFG.Language = config.lng.Rus, "Аргон", "Argon"))
    Private b As New TreeNode(IIf(CFG.Language = config.lng.Rus, "Борон", "Boron"))
    Private p As New TreeNode(IIf(CFG.Language = config.lng.Rus, "Паранид", "Paranid"))
    Private s As New TreeNode(IIf(CFG.Language = config.lng.Rus, "Сплит", "Split"))
    Private t As New TreeNode(IIf(CFG.Language = config.lng.Rus, "Телади", "Teladi"))
    ''' <summary>
    ''' Group nodes for the Nonstandard branch, one per race plus eg; each is attached to EN only
    ''' once its first factory arrives.
    ''' </summary>
    Private ea As TreeNode
    Private eb As TreeNode
    Private ep As TreeNode
    Private es As TreeNode
    Private et As TreeNode
    Private eg As TreeNode
    Private EN As TreeNode

    ''' <summary>
    ''' Factory nodes are passed to RefreshFData because it casts each Tag to MyTag. The group nodes
    ''' and EN hold no tag and only get their text reset. The e-groups inside EN are visited through
    ''' their own fields rather than through EN. BeginUpdate/EndUpdate keep the tree from redrawing
    ''' after each change.
    ''' </summary>
    Public Sub RefreshLng()
        TV.BeginUpdate()
        a.Text = IIf(CFG.Language = config.lng.Rus, "Аргон", "Argon")
        For Each n As TreeNode In a.Nodes
            RefreshFData(n)
        Next
        b.Text = IIf(CFG.Language = config.lng.Rus, "Борон", "Boron")
        For Each n As TreeNode In b.Nodes
            RefreshFData(n)
        Next
        p.Text = IIf(CFG.Language = config.lng.Rus, "Паранид", "Paranid")
        For Each n As TreeNode In p.Nodes
            RefreshFData(n)
        Next
        s.Text = IIf(CFG.Language = config.lng.Rus, "Сплит", "Split")
        For Each n As TreeNode In s.Nodes
            RefreshFData(n)
        Next
        t.Text = IIf(CFG.Language = config.lng.Rus, "Телади", "Teladi")
        For Each n As TreeNode In t.Nodes
            RefreshFData(n)
        Next
        ' The nonstandard race groups reuse the label just set on the matching standard group.
        ea.Text = a.Text
        For Each n As TreeNode In ea.Nodes
            RefreshFData(n)
        Next
        eb.Text = b.Text
        For Each n As TreeNode In eb.Nodes
            RefreshFData(n)
        Next
        ep.Text = p.Text
        For Each n As TreeNode In ep.Nodes
            RefreshFData(n)
        Next
        es.Text = s.Text
        For Each n As TreeNode In es.Nodes
            RefreshFData(n)
        Next
        et.Text = t.Text
        For Each n As TreeNode In et.Nodes
            RefreshFData(n)
        Next
        eg.Text = IIf(CFG.Language = config.lng.Rus, "Гонер", "Goner")
        For Each n As TreeNode In eg.Nodes
            RefreshFData(n)
        Next
        EN.Text = IIf(CFG.Language = config.lng.Rus, "Нестандартные", "Nonstandard")
        TV.EndUpdate()
    End Sub

    ''' <summary>
    ''' Rebuilds one factory node from its tag: it creates a tFactory from the stored index and
    ''' reads the price from the table row with the same ID. The node text and tooltip come out the
    ''' same as in Load.
    ''' </summary>
    Private Sub RefreshFData(ByVal node As TreeNode)
        Dim F As tFactory = New tFactory(CType(node.Tag, MyTag).index)
        ' Column 5 of the matching row holds the price. Select returns an array, and (0) takes its
        ' first match.
        node.Text = String.Format(IIf(CFG.Language = config.lng.Rus, "{0} - цена: {1} кр.", "{0} - price: {1} cr."), F.Name, DB.Tables(0).Select("ID=" & F.ID)(0)(5))
        ' The tooltip is cleared first because the lines below append to it; without this, each
        ' language switch would double the text.
        node.ToolTipText = ""
        If Not F.Product Is Nothing Then
            With node
                ' The cycle in seconds is added to midnight and shown as a time of day, so 90 s
                ' shows as 00:01:30. A cycle of a day or more wraps, e.g. 90000 s shows as
                ' 01:00:00.
                .ToolTipText &= String.Format(IIf(CFG.Language = config.lng.Rus, "Цикл - {0}{1}", "Cicle - {0}{1}"), Date.Parse("00:00:00").AddSeconds(F.Cicle).ToString("HH:mm:ss"), vbCrLf)
                ' Output per minute is Count * 60 / Cicle; for example 15 units over a 90 s cycle
                ' gives 15 * 60 / 90 = 10.
                .ToolTipText &= String.Format(IIf(CFG.Language = config.lng.Rus, "  Продукт - {0}: за цикл - {1}, за минуту - {2}, склад - {3}{4}", "  Product - {0}: per cycle - {1}, per minute - {2}, stock - {3}{4}"), F.Product.Name, F.Product.Count, Format(F.Product.Count * 60 / F.Cicle, "#,##0.#0"), F.Product.WareHouse, vbCrLf)
                .ToolTipText &= String.Format(IIf(CFG.Language = config.lng.Rus, "  Ресурсы:{0}", "  Resources:{0}"), vbCrLf)
                For i As Int32 = 0 To F.bRes.Length - 1
                    .ToolTipText &= String.Format(IIf(CFG.Language = config.lng.Rus, "    {0}: за цикл - {1}, за минуту - {2}, склад - {3}{4}", "    {0}: per cycle - {1}, per minute - {2}, stock - {3}{4}"), F.bRes(i).Name, F.bRes(i).Count, Format(F.bRes(i).Count * 60 / F.Cicle, "#,##0.#0"), F.bRes(i).WareHouse, vbCrLf)
                Next
                ' Only these two product IDs get the extra line.
                If F.Product.ID = 2023 Or F.Product.ID = 2033 Then
                    .ToolTipText &= String.Format(IIf(CFG.Language = config.lng.Rus, "для содержания 25{0}", "for yield 25{0}"), vbCrLf)
                End If
            End With
        End If
        ' Index 3 in the argument array is the line break that separates the three closing facts.
        node.ToolTipText &= String.Format(IIf(CFG.Language = config.lng.Rus, "Рейтинг: {0}.{3}Габариты(ST): {1}.{3}Купить можно в: {2}.", "Notoriety: {0}.{3}Size(ST): {1}.{3}Buy in: {2}."), New Object() {F.Notoriety, F.Size, F.ShipYards, vbCrLf})
    End Sub

    Private Sub frmBrowse_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' These assignments fire SizeChanged and LocationChanged while fLoad is still True, so the
        ' stored values are not overwritten.
        Me.Size = New Size(CFG.bW, CFG.bH)
        Me.Location = New Point(CFG.bX, CFG.bY)
        fLoad = False
        a.ImageIndex = 9 : a.SelectedImageIndex = 9
        b.ImageIndex = 10 : b.SelectedImageIndex = 10
        p.ImageIndex = 11 : p.SelectedImageIndex = 11
        s.ImageIndex = 12 : s.SelectedImageIndex = 12
        t.ImageIndex = 13 : t.SelectedImageIndex = 13
        TV.Nodes.Add(a)
        TV.Nodes.Add(b)
        TV.Nodes.Add(p)
        TV.Nodes.Add(s)
        TV.Nodes.Add(t)
        ' The clones are taken before any factory is added, so they carry only the text and image
        ' of their standard groups and start with no children.
        ea = a.Clone
        eb = b.Clone
        ep = p.Clone
        es = s.Clone
        et = t.Clone
        eg = New TreeNode(IIf(CFG.Language = config.lng.Rus, "Гонер", "Goner"))
        eg.ImageIndex = 15 : eg.SelectedImageIndex = 15
        EN = New TreeNode(IIf(CFG.Language = config.lng.Rus, "Нестандартные", "Nonstandard"))
        ' Column 0 is the factory ID, column 3 selects the race group and column 5 is the price.
        For i As Int32 = 0 To DB.Tables(0).Rows.Count - 1
            With DB.Tables(0)
                Dim F As tFactory = New tFactory(.Rows(i)(0))

                Dim N As New TreeNode(String.Format(IIf(CFG.Language = config.lng.Rus, "{0} - цена: {1} кр.", "{0} - price: {1} cr."), F.Name, .Rows(i)(5)))
                If F.Product IsNot Nothing Then
                    With N
                        .ToolTipText &= String.Format(IIf(CFG.Language = config.lng.Rus, "Цикл - {0}{1}", "Cicle - {0}{1}"), Date.Parse("00:00:00").AddSeconds(F.Cicle).ToString("HH:mm:ss"), vbCrLf)
                        .ToolTipText &= String.Format(IIf(CFG.Language = config.lng.Rus, "  Продукт - {0}: за цикл - {1}, за минуту - {2}, склад - {3}{4}", "  Product - {0}: per cycle - {1}, per minute - {2}, stock - {3}{4}"), F.Product.Name, F.Product.Count, Format(F.Product.Count * 60 / F.Cicle, "#,##0.#0"), F.Product.WareHouse, vbCrLf)
                        .ToolTipText &= String.Format(IIf(CFG.Language = config.lng.Rus, "  Ресурсы:{0}", "  Resources:{0}"), vbCrLf)
                        For iR As Int32 = 0 To F.bRes.Length - 1
                            .ToolTipText &= String.Format(IIf(CFG.Language = config.lng.Rus, "    {0}: за цикл - {1}, за минуту - {2}, склад - {3}{4}", "    {0}: per cycle - {1}, per minute - {2}, stock - {3}{4}"), F.bRes(iR).Name, F.bRes(iR).Count, Format(F.bRes(iR).Count * 60 / F.Cicle, "#,##0.#0"), F.bRes(iR).WareHouse, vbCrLf)
                        Next
                        If F.Product.ID = 2023 Or F.Product.ID = 2033 Then
                            .ToolTipText &= String.Format(IIf(CFG.Language = config.lng.Rus, "для содержания 25{0}", "for yield 25{0}"), vbCrLf)
                        End If
                    End With
                End If
                N.ToolTipText &= String.Format(IIf(CFG.Language = config.lng.Rus, "Рейтинг: {0}.{3}Габариты(ST): {1}.{3}Купить можно в: {2}.", "Notoriety: {0}.{3}Size(ST): {1}.{3}Buy in: {2}."), New Object() {F.Notoriety, F.Size, F.ShipYards, vbCrLf})
                ' The tag is how RefreshFData and cmdAdd_Click find the factory again; group nodes
                ' lack it, so they cannot be added.
                N.Tag = New MyTag(F.ID, MyTag.eType.Factory)

                ' In each case, an ID above 2000 sends the node to the nonstandard copy of the
                ' group. Rows with case 6 and an ID of 2000 or less, and codes outside 1–6, get no
                ' node in the tree.
                Select Case CByte(.Rows(i)(3))
                    Case 1
                        If CInt(.Rows(i)(0)) > 2000 Then
                            ea.Nodes.Add(N)
                            ' The Parent check attaches each nonstandard group to EN on its first
                            ' use only. Groups therefore appear under EN in the order their first
                            ' rows occur.
                            If ea.Parent Is Nothing Then
                                EN.Nodes.Add(ea)
                                ' EN joins the tree the first time any nonstandard group is
                                ' attached, so it appears only when such rows exist.
                                If EN.TreeView Is Nothing Then
                                    Me.TV.Nodes.Add(EN)
                                End If
                            End If
                        Else
                            a.Nodes.Add(N)
                        End If
                    Case 2
                        If CInt(.Rows(i)(0)) > 2000 Then
                            eb.Nodes.Add(N)
                            If eb.Parent Is Nothing Then
                                EN.Nodes.Add(eb)
                                If EN.TreeView Is Nothing Then
                                    Me.TV.Nodes.Add(EN)
                                End If
                            End If
                        Else
                            b.Nodes.Add(N)
                        End If
                    Case 3
                        If CInt(.Rows(i)(0)) > 2000 Then
                            ep.Nodes.Add(N)
                            If ep.Parent Is Nothing Then
                                EN.Nodes.Add(ep)
                                If EN.TreeView Is Nothing Then
                                    Me.TV.Nodes.Add(EN)
                                End If
                            End If
                        Else
                            p.Nodes.Add(N)
                        End If
                    Case 4
                        If CInt(.Rows(i)(0)) > 2000 Then
                            es.Nodes.Add(N)
                            If es.Parent Is Nothing Then
                                EN.Nodes.Add(es)
                                If EN.TreeView Is Nothing Then
                                    Me.TV.Nodes.Add(EN)
                                End If
                            End If
                        Else
                            s.Nodes.Add(N)
                        End If
                    Case 5
                        If CInt(.Rows(i)(0)) > 2000 Then
                            et.Nodes.Add(N)
                            If et.Parent Is Nothing Then
                                EN.Nodes.Add(et)
                                If EN.TreeView Is Nothing Then
                                    Me.TV.Nodes.Add(EN)
                                End If
                            End If
                        Else
                            t.Nodes.Add(N)
                        End If
                    Case 6
                        If CInt(.Rows(i)(0)) > 2000 Then
                            eg.Nodes.Add(N)
                            If eg.Parent Is Nothing Then
                                EN.Nodes.Add(eg)
                                If EN.TreeView Is Nothing Then
                                    Me.TV.Nodes.Add(EN)
                                End If
                            End If
                        End If
                End Select
            End With
        Next
    End Sub

    ''' <summary>
    ''' The event is Shared, so listeners subscribe on the class rather than on a form instance. The
    ''' count comes straight from the CNT control.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        If TV.SelectedNode Is Nothing Then Exit Sub
        If Not TypeOf TV.SelectedNode.Tag Is MyTag Then Exit Sub
        RaiseEvent AddFactory(CType(TV.SelectedNode.Tag, MyTag).index, CNT.Value)
    End Sub

    ''' <summary>
    ''' A double-click takes the same path as the button, so double-clicking a race group does
    ''' nothing.
    ''' </summary>
    Private Sub TV_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TV.DoubleClick
        cmdAdd_Click(cmdAdd, New EventArgs)
    End Sub

    Private Sub frmBrowse_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LocationChanged
        If fLoad Then Exit Sub
        ' While the window is minimized, its position is not saved, so CFG keeps the last restored
        ' location.
        If Not Me.WindowState = FormWindowState.Minimized Then
            CFG.bX = Me.Location.X : CFG.bY = Me.Location.Y
        End If
    End Sub

    Private Sub frmBrowse_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        If fLoad Then Exit Sub
        ' The same minimized check applies here, so a minimized window does not overwrite the
        ' saved width and height.
        If Not Me.WindowState = FormWindowState.Minimized Then
            CFG.bW = Me.Width : CFG.bH = Me.Height
        End If
    End Sub
End Class
