' Models one production complex as a list of buildings, an index of them by ID, and one shared
' tProduct per ware ID. Each ware is classed as Product, SubProduct or Resource according to
' whether the complex only makes it, both makes and uses it, or only uses it. Adding or removing a
' building goes through RefreshData, which merges the building's inputs and output into the ware
' table, and then through ComputeMake, which decides whether the complex can run. The class is its
' own ICustomTypeDescriptor, so a property grid shows one price row per ware, and each row reads
' or writes the ware selected by CurrentID. Only the name, ID, action and building list are
' serialized, so Initialize must rebuild the indexes and wares on a loaded copy. The aggregate
' properties give building and kit cost, hourly profit and spending, and payback time, and
' ToString2 prints them as a report.
Imports complexplanner.mdlMain


''' <summary>
''' Serializable is required by the BinaryFormatter in SaveAsTemplate, and every serialized field's
''' type, including tFactoriesCollection and the buildings it holds, must be serializable too, or
''' Serialize throws.
''' </summary>
<Serializable()> Public Class Complex
    Implements ComponentModel.ICustomTypeDescriptor

#Region " Класс фабрики в комплексе "
    ''' <summary>
    ''' One consuming building in ComputeFact's balancing of a ware that runs short: intNum is its
    ''' index in _Factories, intFC its building count, intTime its Cicle and dblVolm its
    ''' per-building consumption.
    ''' </summary>
    Public Structure SingleFab
        Public intNum As Integer
        Public intTime As Integer
        Public dblVolm As Single
        Public intFC As Integer
        ''' <summary>
        ''' Cycle time multiplied by per-building volume, used as the sort and grouping key. For
        ''' example, Cicle 2 with volume 3 gives 6.
        ''' </summary>
        Public dblTmV As Single
    End Structure
    ''' <summary>
    ''' A group of consumers that share one dblTmV value: the _Factories indices, how many there
    ''' are, their total building count, and their combined demand.
    ''' </summary>
    Public Structure MultiFab
        Public arrNum() As Integer
        Public intCount As Integer
        Public intSum As Integer
        ''' <summary>
        ''' Sum of volume × building count × current ColomnMul over the group's members, so the
        ''' demand reflects scaling done in earlier passes.
        ''' </summary>
        Public dblSum As Single
    End Structure
#End Region
#Region " Constant Base Variables and Properties "
    Private _Name As String = ""
    ''' <summary>
    ''' Ware ID mapped to the single tProduct shared by every building in the complex that makes or
    ''' uses that ware. It is not serialized, so Initialize recreates it.
    ''' </summary>
    <NonSerialized()> Private _Ware As New Hashtable
    ''' <summary>
    ''' Building ID mapped to the building. Keys come from Hashtable.Add, so a second building with
    ''' an existing ID must go through the merge branches of AddFactory or AddMine instead.
    ''' </summary>
    <NonSerialized()> Private _Fabs As New Hashtable

    ''' <summary>
    ''' ID of the ware that the PR, sPRBay, sPRSell and RES accessors act on. It must name a key of
    ''' _Ware before they are used, otherwise the cast yields Nothing and the access throws
    ''' NullReferenceException.
    ''' </summary>
    <NonSerialized()> Private _CurrentID As Integer

    ''' <summary>
    ''' The serialized list of buildings, which Initialize uses to rebuild _Fabs and _Ware. Its IDs
    ''' must be distinct, because Initialize adds each one to _Fabs with Hashtable.Add.
    ''' </summary>
    Private _Factories As tFactoriesCollection
    Enum sPRAction As Byte
        Пок_Прод = 0
        Продавать = 1
    End Enum
    Private _sPRAction As sPRAction = sPRAction.Пок_Прод
    <NonSerialized()> Private _Node As System.Windows.Forms.TreeNode = Nothing
    Private _ID As Integer
    ''' <summary>
    ''' Set only by ComputeMake. True means the ware 2013 balance shows the complex cannot run.
    ''' </summary>
    <NonSerialized()> Private _NotWork As Boolean = False

#Region "CustomTypeDescriptor"
    Function GetDefaultEvent() As System.ComponentModel.EventDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultEvent
        Return System.ComponentModel.TypeDescriptor.GetDefaultEvent(Me, True)
    End Function
    Function GetDefaultProperty() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ICustomTypeDescriptor.GetDefaultProperty
        Return System.ComponentModel.TypeDescriptor.GetDefaultProperty(Me, True)
    End Function
    Function GetEditor(ByVal editorBaseType As System.Type) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetEditor
        Return Nothing
    End Function
    Function GetEvents() As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return System.ComponentModel.TypeDescriptor.GetEvents(Me, True)
    End Function
    Function GetEvents(ByVal attributes() As System.Attribute) As System.ComponentModel.EventDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetEvents
        Return System.ComponentModel.TypeDescriptor.GetEvents(Me, attributes, True)
    End Function
    Function GetAttributes() As System.ComponentModel.AttributeCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetAttributes
        Return System.ComponentModel.TypeDescriptor.GetAttributes(Me, True)
    End Function
    Function GetClassName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetClassName
        Return System.ComponentModel.TypeDescriptor.GetClassName(Me, True)
    End Function
    Function GetComponentName() As String Implements System.ComponentModel.ICustomTypeDescriptor.GetComponentName
        Return System.ComponentModel.TypeDescriptor.GetComponentName(Me, True)
    End Function
    Function GetConverter() As System.ComponentModel.TypeConverter Implements System.ComponentModel.ICustomTypeDescriptor.GetConverter
        Return System.ComponentModel.TypeDescriptor.GetConverter(Me, True)
    End Function
    ''' <summary>
    ''' Builds the grid's property list from the templates PR, sPRBay, sPRSell and RES by wrapping
    ''' the matching template once per ware with the ware's name, ID and price range. Name and
    ''' Action are found by name and kept as fixed rows.
    ''' </summary>
    Function GetProperties(ByVal attributes() As System.Attribute) As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Dim i, j As Integer
        Dim colAll As ComponentModel.PropertyDescriptorCollection = System.ComponentModel.TypeDescriptor.GetProperties(Me, attributes, True)
        ' The array holds _Ware.Count + 2 slots, and a slot that no ware fills stays Nothing.
        Dim res(_Ware.Count + 1) As ComponentModel.PropertyDescriptor
        Dim PR_0, sPRSl_0, sPRBa_0, RES_0 As ComponentModel.PropertyDescriptor
        Dim pt As tProduct
        PR_0 = Nothing
        sPRSl_0 = Nothing
        sPRBa_0 = Nothing
        RES_0 = Nothing
        ' Only the attribute-filtered set is searched, so a template missing from it stays
        ' Nothing, and any ware that needs it makes the Description access throw.
        For i = 0 To colAll.Count - 1
            Select Case colAll(i).Name
                Case "Name" : res(0) = colAll(i)
                Case "Action" : res(1) = colAll(i)
                Case "PR" : PR_0 = colAll(i)
                Case "sPRBay" : sPRBa_0 = colAll(i)
                Case "sPRSell" : sPRSl_0 = colAll(i)
                Case "RES" : RES_0 = colAll(i)
            End Select
        Next
        ' Ware rows are written from slot 1 onward, one slot per ware in Hashtable enumeration
        ' order, and j advances even when a ware gets no row.
        j = 1
        For Each pt In _Ware.Values
            Select Case pt.Type
                Case tProduct.WareType.Product
                    ' For MinPrice 10, AvgPrice 15 and MaxPrice 20, the row text is the template
                    ' description, then a line break, then "(10,15,20)".
                    res(j) = New VirtualProperty(PR_0, pt.Name, pt.ID, String.Format("{0} (Мин,Ср,Макс){1}({2},{3},{4})", PR_0.Description, vbCrLf, pt.MinPrice, pt.AvgPrice, pt.MaxPrice))
                Case tProduct.WareType.SubProduct
                    ' A sub-product with surplus is offered for sale and one with a shortfall is
                    ' offered for purchase. When made and used rates are exactly equal, the ware
                    ' gets no row.
                    If pt.MakeFactPerMinute > pt.UsePerMinute Then
                        res(j) = New VirtualProperty(sPRSl_0, pt.Name, pt.ID, String.Format("{0} (Мин,Ср,Макс){1}({2},{3},{4})", sPRSl_0.Description, vbCrLf, pt.MinPrice, pt.AvgPrice, pt.MaxPrice))
                    ElseIf pt.MakeFactPerMinute < pt.UsePerMinute Then
                        ' Wares 2013 and 2053 never get a purchase row, even when short.
                        If Not (pt.ID = 2013 Or pt.ID = 2053) Then
                            res(j) = New VirtualProperty(sPRBa_0, pt.Name, pt.ID, String.Format("{0} (Мин,Ср,Макс){1}({2},{3},{4})", sPRBa_0.Description, vbCrLf, pt.MinPrice, pt.AvgPrice, pt.MaxPrice))
                        End If
                    End If
                Case tProduct.WareType.Resource
                    res(j) = New VirtualProperty(RES_0, pt.Name, pt.ID, String.Format("{0} (Мин,Ср,Макс){1}({2},{3},{4})", RES_0.Description, vbCrLf, pt.MinPrice, pt.AvgPrice, pt.MaxPrice))
            End Select
            j += 1
        Next
        colAll = Nothing
        Return New ComponentModel.PropertyDescriptorCollection(res)
    End Function
    Function GetProperties() As System.ComponentModel.PropertyDescriptorCollection Implements System.ComponentModel.ICustomTypeDescriptor.GetProperties
        Return System.ComponentModel.TypeDescriptor.GetProperties(Me, True)
    End Function
    ''' <summary>
    ''' Returning Me makes the grid invoke every descriptor, including the per-ware ones, on this
    ''' instance.
    ''' </summary>
    Function GetPropertyOwner(ByVal pd As System.ComponentModel.PropertyDescriptor) As Object Implements System.ComponentModel.ICustomTypeDescriptor.GetPropertyOwner
        Return Me
    End Function
#End Region
#End Region

    ''' <summary>
    ''' Builds a complex with no buildings and a tree node labelled with the name and tagged with
    ''' the complex ID. _Ware and _Fabs start empty from their field initializers.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal ComplexID As Integer)
        _Name = name
        _ID = ComplexID
        _Factories = New tFactoriesCollection
        _Node = New System.Windows.Forms.TreeNode(_Name)
        _Node.Tag = New MyTag(_ID, MyTag.eType.Complex)
    End Sub

#Region " Properties of Complex (filter browsable property) "
    <ComponentModel.Browsable(True), _
     ComponentModel.DisplayName("Название"), _
     ComponentModel.Description("Название комплекса"), _
     ComponentModel.Category("Общие")> _
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            ' An empty name is ignored, so the name and node text never become blank through this
            ' setter.
            If Value = "" Then Exit Property
            _Name = Value
            ' The node is not serialized, so on a loaded copy it is rebuilt here on first rename,
            ' just as in the Node getter.
            If _Node Is Nothing Then
                _Node = New System.Windows.Forms.TreeNode(_Name)
                _Node.Tag = New MyTag(_ID, MyTag.eType.Complex)
            Else
                _Node.Text = Value
            End If
        End Set
    End Property

    <ComponentModel.Browsable(False), _
     ComponentModel.Description("Действия с промежуточными продуктами."), _
     ComponentModel.Category("Общие"), _
     ComponentModel.DisplayName("Пром. прод.")> _
    Public Property Action() As sPRAction
        Get
            Return _sPRAction
        End Get
        Set(ByVal Value As sPRAction)
            _sPRAction = Value
            ' The choice is also copied to CurComplexAction, which lives outside this instance, so
            ' the latest complex whose action was set decides its value.
            CurComplexAction = Value
        End Set
    End Property

    <ComponentModel.Browsable(True), _
    ComponentModel.DisplayName("Product"), _
     ComponentModel.Description("Цена продажи."), _
     ComponentModel.Category("Продукты"), _
     ComponentModel.RefreshProperties(ComponentModel.RefreshProperties.All) _
    > Public Property PR() As Integer
        Get
            ' PR, sPRSell, sPRBay and RES all read and write the same Price field of the ware at
            ' _CurrentID. They differ only in the grid category they appear under and in what
            ' their setters do besides.
            Return CType(_Ware(_CurrentID), tProduct).Price
        End Get
        Set(ByVal Value As Integer)
            CType(_Ware(_CurrentID), tProduct).Price = Value
        End Set
    End Property
    <ComponentModel.Browsable(True), _
     ComponentModel.DisplayName("SubProductBay"), _
     ComponentModel.Description("Цена закупки недостающего количества."), _
     ComponentModel.Category("Пром. продукты (закуп)"), _
     ComponentModel.RefreshProperties(ComponentModel.RefreshProperties.All) _
    > Public Property sPRBay() As Single
        Get
            Return CType(_Ware(_CurrentID), tProduct).Price
        End Get
        Set(ByVal Value As Single)
            CType(_Ware(_CurrentID), tProduct).Price = Value
            ' BasePrice follows the entered price only when Action is not Продавать and the ware
            ' is short. For example, Use 5 and MakeFact 3 give a shortfall of 2, so a price of 40
            ' also becomes BasePrice 40.
            If Action <> sPRAction.Продавать And CType(_Ware(_CurrentID), tProduct).UsePerMinute - CType(_Ware(_CurrentID), tProduct).MakeFactPerMinute > 0 Then
                CType(_Ware(_CurrentID), tProduct).BasePrice = Value
            End If
        End Set
    End Property
    <ComponentModel.Browsable(True), _
     ComponentModel.DisplayName("SubProductSell"), _
     ComponentModel.Description("Цена продажи излишков."), _
     ComponentModel.Category("Пром. продукты (продажа)"), _
     ComponentModel.RefreshProperties(ComponentModel.RefreshProperties.All) _
    > Public Property sPRSell() As Integer
        Get
            Return CType(_Ware(_CurrentID), tProduct).Price
        End Get
        Set(ByVal Value As Integer)
            CType(_Ware(_CurrentID), tProduct).Price = Value
        End Set
    End Property
    <ComponentModel.Description("Цена покупки."), _
     ComponentModel.Browsable(True), _
    ComponentModel.DisplayName("Resource"), _
     ComponentModel.RefreshProperties(ComponentModel.RefreshProperties.All), _
     ComponentModel.Category("Ресурсы")> Public Property RES() As Single
        Get
            Return CType(_Ware(_CurrentID), tProduct).Price
        End Get
        Set(ByVal Value As Single)
            CType(_Ware(_CurrentID), tProduct).Price = Value
            ' Price and BasePrice are both capped at MaxPrice. For example, entering 150 with
            ' MaxPrice 100 gives Price 100 and BasePrice 100.
            If Value > CType(_Ware(_CurrentID), tProduct).MaxPrice Then Value = CType(_Ware(_CurrentID), tProduct).MaxPrice
            CType(_Ware(_CurrentID), tProduct).BasePrice = Value
        End Set
    End Property
    <ComponentModel.Browsable(False)> Public Property Node() As System.Windows.Forms.TreeNode
        Get
            ' The node is recreated on demand with the current name and ID, because it is not
            ' serialized.
            If _Node Is Nothing Then
                _Node = New System.Windows.Forms.TreeNode(_Name)
                _Node.Tag = New MyTag(_ID, MyTag.eType.Complex)
            End If
            Return _Node
        End Get
        Set(ByVal Value As System.Windows.Forms.TreeNode)
            _Node = Value
        End Set
    End Property

    <ComponentModel.Browsable(False)> Public Property CurrentID() As Integer
        Set(ByVal Value As Integer)
            _CurrentID = Value
        End Set
        Get
            Return _CurrentID
        End Get
    End Property

    <ComponentModel.Browsable(False)> Public ReadOnly Property NotWork() As Boolean
        Get
            Return _NotWork
        End Get
    End Property
    <ComponentModel.Browsable(False)> Public ReadOnly Property Factories() As tFactoriesCollection
        Get
            Return _Factories
        End Get
    End Property
    <ComponentModel.Browsable(False)> Public ReadOnly Property Ware() As Hashtable
        Get
            Return _Ware
        End Get
    End Property

    <ComponentModel.Browsable(False)> Public ReadOnly Property FactoriesPrice() As Long
        Get
            Dim m As Long = 0
            For i As Integer = 0 To _Factories.Count - 1
                ' Adds each building's Price into a Long so the total of many buildings does not
                ' overflow Integer.
                m += _Factories(i).Price
            Next
            Return m
        End Get
    End Property

    <ComponentModel.Browsable(False)> Public ReadOnly Property FactoriesCount() As Integer
        Get
            Dim m As Integer = 0
            For i As Integer = 0 To _Factories.Count - 1
                m += _Factories(i).Count
            Next
            Return m
        End Get
    End Property

    <ComponentModel.Browsable(False)> Public ReadOnly Property KitsPrice() As Long
        Get
            ' CLng makes the multiplication run in Long. _KitPrice is defined outside this class.
            Return CLng(_KitPrice) * KitsCount
        End Get
    End Property

    <ComponentModel.Browsable(False)> Public ReadOnly Property FullPrice() As Long
        Get
            Return FactoriesPrice + KitsPrice
        End Get
    End Property

    <ComponentModel.Browsable(False)> Public ReadOnly Property KitsCount() As Integer
        Get
            ' One kit fewer than the total number of buildings, and none for an empty complex. For
            ' example, two buildings with Count 2 and 1 give FactoriesCount 3 and 2 kits.
            Return IIf(FactoriesCount = 0, 0, FactoriesCount - 1)
        End Get
    End Property


    <ComponentModel.Browsable(False)> Public ReadOnly Property FullProfit() As Long
        Get
            Dim m As Long = 0
            Dim wr As tProduct
            For Each wr In _Ware.Values
                ' Total of every ware's ProfitValue, whatever its type. Its sign and units come
                ' from tProduct.
                m += wr.ProfitValue
            Next
            Return m
        End Get
    End Property

    <ComponentModel.Browsable(False)> Public ReadOnly Property FullBay() As Long
        Get
            Dim m As Long = 0
            Dim wr As tProduct
            For Each wr In Me._Ware.Values
                With wr
                    If .NeedBay Then
                        ' Shortfall per minute times price, times 60 to give an hourly figure. For
                        ' example, Use 10, MakeFact 4 and Price 5 give 6 × 5 × 60 = 1800.
                        m += (.UsePerMinute - .MakeFactPerMinute) * .Price * 60
                    End If
                End With
            Next
            Return m
        End Get
    End Property

    <ComponentModel.Browsable(False)> Public ReadOnly Property Time() As String
        Get
            ' Zero profit returns "---" instead of dividing by zero.
            If Me.FullProfit = 0 Then Return "---"
            ' Payback time in hours is FullPrice / FullProfit, converted to seconds and split into
            ' h:m:s. For example, 1,000,000 / 400,000 = 2.5 h = 9000 s, which prints as
            ' "02:30:00".
            Dim Seconds As Integer = CInt(Me.FullPrice / Me.FullProfit * 60 * 60)
            Dim H As Integer = Seconds \ 3600
            Dim M As Integer = (Seconds Mod 3600) \ 60
            Dim S As Integer = (Seconds Mod 3600) Mod 60
            Return String.Format("{0}:{1}:{2}", H.ToString("00"), M.ToString("00"), S.ToString("00"))
        End Get
    End Property

    <ComponentModel.Browsable(False)> _
    Public Property ID() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal Value As Integer)
            _ID = Value
        End Set
    End Property


#End Region
#Region "Methods of Complex"
    ''' <summary>
    ''' Replaces every listed building with a freshly built one of the same ID and carries over its
    ''' Count, its product's Price and NPCTrade, and each resource's Price and NPCTrade. It then
    ''' re-indexes the building in _Fabs and merges its wares through RefreshData, in list order. It
    ''' must run on a deserialized copy before any other member that uses _Ware or _Fabs.
    ''' </summary>
    Sub Initialize(ByVal id As Integer)
        _Ware = New Hashtable
        _Fabs = New Hashtable
        _ID = id
        Dim i, j As Integer, fusecount As Integer, usePR As Integer, fuseRS() As Integer, isNPCPR As Boolean, isNPCRES() As Boolean
        For i = 0 To _Factories.Count - 1
            ' A mine whose ID is below 2000 is re-keyed to base × 1000 + Yeld. For example, ID
            ' 1057 with Yeld 50 becomes (1057 − 1000 − 50) × 1000 + 50 = 7050.
            If TypeOf _Factories(i) Is tMine AndAlso _Factories(i).ID < 2000 Then
                _Factories(i).PatchID(((_Factories(i).ID - 1000 - CType(_Factories(i), tMine).Yeld) * 1000) + (CType(_Factories(i), tMine).Yeld))
            End If
            fusecount = _Factories(i).Count
            If _Factories(i).Product Is Nothing Then
                ' A building that makes nothing has no wares to carry over.
                _Factories(i) = New tFactory(_Factories(i).ID)
                _Factories(i).Count = fusecount
                _Fabs.Add(_Factories(i).ID, _Factories(i))
                Continue For
            End If
            ' Prices and NPC flags are saved before the building is replaced, because the new
            ' instance starts with its own defaults.
            usePR = _Factories(i).Product.Price
            isNPCPR = _Factories(i).Product.NPCTrade
            ' The array is sized from bRes, so Resources must have at least that many entries.
            ReDim fuseRS(_Factories(i).bRes.Length - 1)
            ReDim isNPCRES(fuseRS.Length - 1)
            For j = 0 To fuseRS.Length - 1
                fuseRS(j) = _Factories(i).Resources(j).Price
                isNPCRES(j) = _Factories(i).Resources(j).NPCTrade
            Next
            If TypeOf _Factories(i) Is tMine Then
                ' The mine's base ID is recovered from the combined ID. For example, 7050 with
                ' Yeld 50 gives (7050 − 50) / 1000 = 7, so the mine is rebuilt as tMine(7, 50).
                _Factories(i) = New tMine(CInt((_Factories(i).ID - CType(_Factories(i), tMine).Yeld) / 1000), CType(_Factories(i), tMine).Yeld)
            Else
                _Factories(i) = New tFactory(_Factories(i).ID)
            End If
            _Factories(i).Count = fusecount
            _Factories(i).Product.Price = usePR
            _Factories(i).Product.NPCTrade = isNPCPR
            For j = 0 To fuseRS.Length - 1
                _Factories(i).Resources(j).Price = fuseRS(j)
                _Factories(i).Resources(j).NPCTrade = isNPCRES(j)
            Next
            ' _Fabs was reset above, so a duplicate ID in _Factories would make this Add throw.
            _Fabs.Add(_Factories(i).ID, _Factories(i))
            RefreshData(_Factories(i), True)
        Next
        ' ComputeMake runs once after all wares are merged, because it reads the totals of wares
        ' 2013 and 2053, and RefreshLng then runs on every indexed building.
        ComputeMake()
        RefreshLng()
    End Sub

    Sub RefreshLng()
        Dim f As tFactory
        For Each f In _Fabs.Values
            f.RefreshLng()
        Next
    End Sub

    Function GetFactory(ByVal id As Integer) As tFactory
        ' A missing ID returns Nothing, because the Hashtable indexer does so.
        Return _Fabs(id)
    End Function

    Sub RemoveFactory(ByVal f As tFactory)
        f.Count = 0
        ' The list is walked backwards so that RemoveAt does not shift unvisited entries, and
        ' every entry with this ID is removed.
        For i As Integer = _Factories.Count - 1 To 0 Step -1
            If _Factories(i).ID = f.ID Then
                _Factories.RemoveAt(i)
            End If
        Next
        _Fabs.Remove(f.ID)
        ' A building that makes nothing has no wares to update.
        If f.Product Is Nothing Then Exit Sub
        ' After the building is detached, a product nobody makes any more is dropped if it was
        ' only an output. If it was also consumed, it becomes a Resource and its pricing is
        ' refreshed.
        f.Product.ClearFactory(f)
        If f.Product.MakePerMinute = 0 Then
            Select Case f.Product.Type
                Case tProduct.WareType.Product : _Ware.Remove(f.Product.ID)
                Case tProduct.WareType.SubProduct : f.Product.Type = tProduct.WareType.Resource : f.Product.OnBasePriceChanged()
            End Select
        End If
        For i As Integer = 0 To f.Resources.Count - 1
            Select Case f.Resources(i).Type
                Case tProduct.WareType.SubProduct
                    ' An input that no other building still consumes turns back into a Product,
                    ' and its pricing is refreshed in either case.
                    If f.Resources(i).UsePerMinute = 0 Then f.Resources(i).Type = tProduct.WareType.Product
                    f.Resources(i).OnBasePriceChanged()
                Case tProduct.WareType.Resource
                    ' Use below 0.0001 counts as no use, so a Resource with no consumers left is
                    ' removed from _Ware.
                    If f.Resources(i).UsePerMinute < 0.0001 Then
                        _Ware.Remove(f.Resources(i).ID)
                    End If
            End Select
        Next
        ComputeMake()
    End Sub

    Function AddMine(ByVal mine_id As Integer, ByVal yeld As Integer, Optional ByVal count As Integer = 1) As System.Windows.Forms.TreeNode
        ' A mine is constructed first only to learn its combined ID. If that ID is already
        ' indexed, only the existing mine's Count grows, no new node is returned, and nothing is
        ' recalculated.
        Dim mine As New tMine(mine_id, yeld)
        Dim mineKey As Integer = mine.ID
        If _Fabs.ContainsKey(mineKey) Then
            mine = _Fabs(mineKey)
            mine.Count += count
            Return Nothing
        Else
            mine.Count += count
            _Factories.Add(mine)
            _Fabs.Add(mine.ID, mine)
            If mine.Product IsNot Nothing Then
                RefreshData(mine, True)
                mine.Product.OnBasePriceChanged()
                ComputeMake()
            End If
            Return mine.Node
        End If
    End Function


    ''' <summary>
    ''' Adds count buildings of type id, or grows an existing one, and returns the tree nodes to
    ''' insert. Products 2023 and 2033 take the mine path instead, where count is ignored and each
    ''' valid content value calls AddMine once.
    ''' </summary>
    Function AddFactory(ByRef id As Integer, Optional ByVal count As Integer = 1) As System.Windows.Forms.TreeNode()
        Dim f As tFactory
        If Not _Fabs.ContainsKey(id) Then
            f = New tFactory(id)
            ' Products 2023 and 2033 are added as mines, one per entered content value. Values
            ' outside 1..1000 are skipped and leave an empty slot in the returned array.
            ' Non-numeric input makes CInt throw, and only the mines added before it are returned.
            If Not (f.Product Is Nothing) AndAlso (((f.Product.ID = 2023) Or (f.Product.ID = 2033))) Then
                Dim nds() As TreeNode = New TreeNode() {}
                Try
                    Dim s() As String = Split(InputBox("Введите содержание астероида одним целым числом" & vbCrLf & "или содержание нескольких астероидов через запятую:", , 0), ",")
                    Dim i As Integer
                    ReDim nds(s.Length - 1)
                    For i = 0 To s.Length - 1
                        If CInt(s(i)) > 0 AndAlso CInt(s(i)) <= 1000 Then
                            ' AddMine returns Nothing for a mine that already exists, which also
                            ' leaves its slot empty. For example, with input "300,0,1500" only
                            ' slot 0 can receive a node.
                            nds(i) = AddMine(id, CInt(s(i)))
                        End If
                    Next
                    Return nds
                Catch exp As Exception
                    Return nds
                End Try
            Else
                f.Count += count
                _Factories.Add(f)
                _Fabs.Add(f.ID, f)
                If f.Product IsNot Nothing Then
                    RefreshData(f, True)
                    f.Product.OnBasePriceChanged()
                    ComputeMake()
                End If
                Return New TreeNode() {f.Node}
            End If
        Else
            ' The building is already indexed, so only its Count grows. No wares are merged again,
            ' and an empty array tells the caller there is no new node.
            f = _Fabs(id)
            f.Count += count
            If Not (f.Product Is Nothing) Then
                f.Product.OnBasePriceChanged()
                ComputeMake()
            End If
            Return New TreeNode() {}
        End If
    End Function

    ''' <summary>
    ''' Registers a prebuilt building. If its ID is already indexed, only its Count is added to the
    ''' existing building, the passed object is not kept, and Nothing is returned.
    ''' </summary>
    Function AddFactory(ByVal f As tFactory) As System.Windows.Forms.TreeNode
        If Not _Fabs.ContainsKey(f.ID) Then
            _Factories.Add(f)
            _Fabs.Add(f.ID, f)
            If f.Product IsNot Nothing Then
                RefreshData(f, True)
                f.Product.OnBasePriceChanged()
                ComputeMake()
            End If
            Return f.Node
        Else
            Dim fca As tFactory = _Fabs(f.ID)
            fca.Count += f.Count
            If fca.Product IsNot Nothing Then
                fca.Product.OnBasePriceChanged()
                ComputeMake()
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Merges a building's inputs and output into _Ware and sets their types. A ware that is used
    ''' is made a SubProduct if it is also made, a Resource otherwise, and a ware that is only made
    ''' stays a Product. The building must have a non-null Product.
    ''' </summary>
    Sub RefreshData(ByVal f As tFactory, Optional ByVal added As Boolean = True)
        Dim i As Integer, p, p_0 As tProduct
        For i = 0 To f.Resources.Count - 1
            If _Ware.ContainsKey(f.Resources(i).ID) Then
                p = _Ware(f.Resources(i).ID)
                ' Use rates are summed only when added is True, while WareHouse stock is summed on
                ' every call.
                If added Then p.UsePerMinute += f.Resources(i).UsePerMinute
                p.WareHouse += f.Resources(i).WareHouse
                Select Case p.Type
                    Case tProduct.WareType.Product : p.Type = tProduct.WareType.SubProduct
                End Select
                ' The building's resource entry is replaced by the shared ware, so every consumer
                ' of an ID points at one tProduct.
                f.Resources(i) = p
            Else
                p_0 = f.Resources(i)
                p_0.Type = tProduct.WareType.Resource
                ' The first building to use a ware contributes its own tProduct object to _Ware,
                ' with its own UsePerMinute as the starting total.
                _Ware.Add(f.Resources(i).ID, p_0)
            End If
        Next
        ' An output already used as a Resource becomes a SubProduct, and in both branches
        ' SetFactory links the building to the ware.
        If _Ware.ContainsKey(f.Product.ID) Then
            p = _Ware(f.Product.ID)
            p.WareHouse += f.WareHouse
            Select Case p.Type
                Case tProduct.WareType.Resource : p.Type = tProduct.WareType.SubProduct
            End Select
            p.SetFactory(f)
        Else
            p_0 = f.Product
            p_0.Type = tProduct.WareType.Product
            _Ware.Add(f.Product.ID, p_0)
            p_0.SetFactory(f)
        End If
    End Sub


    ''' <summary>
    ''' Re-keys a building in _Fabs and among its product's factories after its ID has changed.
    ''' oldID must be present.
    ''' </summary>
    Sub PatchID(ByVal oldID As Integer)
        Dim f As tFactory = _Fabs(oldID)
        _Fabs.Remove(oldID)
        _Fabs.Add(f.ID, f)
        ' The product's Factories table is keyed by building ID as well, so both tables are
        ' re-keyed, and f.Product must not be Nothing.
        f.Product.Factories.Remove(oldID)
        f.Product.Factories.Add(f.ID, f)
        f = Nothing
    End Sub

    Sub ReComputeBasePrice()
    End Sub
    ''' <summary>
    ''' Builds a buildings × wares rate matrix, then repeatedly finds the first NPC-traded ware
    ''' whose net rate is below −0.0001 and scales down its consumers' column multipliers until
    ''' production covers them. It stops after 101 passes or when no ware is short. Every building
    ''' must have a Product, and _Ware must not change during the call, so that each enumeration
    ''' keeps the same column order.
    ''' </summary>
    Private Sub ComputeFact()

        Dim i, j, k As Integer
        ' Row i is a building and column j is a ware in _Ware enumeration order. Positive entries
        ' are production and negative entries are consumption.
        Dim InMatrix(_Factories.Count - 1, _Ware.Count - 1) As Single
        Dim ColomnMul(_Factories.Count - 1) As Single

        Dim tPoyasMoney, tPoyasWare, tDempMoney As Single
        Dim DempCost As Single, intDemp As Integer
        Dim wr As tProduct, fc As tProduct
        Dim Support As tFactory

        For i = 0 To _Factories.Count - 1
            j = 0
            For Each wr In _Ware.Values
                If wr.ID = Me._Factories(i).Product.ID Then
                    InMatrix(i, j) = _Factories(i).MakePerMinute
                End If
                For Each fc In _Factories(i).Resources
                    If wr.ID = fc.ID Then
                        Support = New tFactory(Me._Factories(i).ID)
                        ' Consumption is the per-building use of a freshly built factory of the
                        ' same ID, read at the position this ware holds in the live building's
                        ' Resources, times the building count, and negated.
                        InMatrix(i, j) = -Me._Factories(i).Count * Support.Resources(_Factories(i).Resources.IndexOf(wr.ID)).UsePerMinute
                    End If
                Next
                j += 1
            Next
            ColomnMul(i) = 1
        Next

        ' j counts columns here because it advances in step with the ware enumeration.
        For k = 0 To 100
            j = 0
            Dim norm As Boolean = True



            For Each wr In _Ware.Values
                If wr.NPCTrade Then
                    DempCost = 0
                    tPoyasMoney = 0
                    tPoyasWare = 0

                    intDemp = 0

                    For i = 0 To _Factories.Count - 1 'Перебор первого индекса(фабрик)
                        ' Scaled negative entries add up the demand and count the consumers, while
                        ' positive entries add up the supply in tPoyasMoney.
                        If ColomnMul(i) * InMatrix(i, j) < 0 Then
                            tPoyasWare -= ColomnMul(i) * InMatrix(i, j)
                            intDemp += 1
                        ElseIf ColomnMul(i) * InMatrix(i, j) > 0 Then
                            tPoyasMoney += ColomnMul(i) * InMatrix(i, j)
                        End If
                        DempCost += ColomnMul(i) * InMatrix(i, j)
                    Next

                    ' A net rate below −0.0001 means demand exceeds supply. For example, supply 10
                    ' and demand 14 give −4.
                    If DempCost < -0.0001 Then 'ПЕРИОД УЖЕ ДОЛЖЕН ПОДЕРЖИВАТЬСЯ

                        Dim arrSingleDemp(intDemp - 1) As SingleFab
                        Dim arrDemp(intDemp - 1) As MultiFab
                        Dim intDempCounter As Short = 0


                        For i = 0 To _Factories.Count - 1  'проходим по фабрикам
                            If ColomnMul(i) * InMatrix(i, j) < 0 Then
                                arrSingleDemp(intDempCounter).intNum = i
                                arrSingleDemp(intDempCounter).intFC = _Factories(i).Count
                                arrSingleDemp(intDempCounter).intTime = _Factories(i).Cicle
                                arrSingleDemp(intDempCounter).dblVolm = -InMatrix(i, j) / arrSingleDemp(intDempCounter).intFC
                                arrSingleDemp(intDempCounter).dblTmV = arrSingleDemp(intDempCounter).intTime * arrSingleDemp(intDempCounter).dblVolm

                                intDempCounter += 1
                            End If
                        Next

                        If intDemp > 1 Then
                            'ИНАЧЕ КОЭФ РАВЕН ЕДИНИЦЕ. 
                            Dim holder As SingleFab
                            Dim l, m As Short
                            ' Consumers are sorted by dblTmV in ascending order by pairwise swaps,
                            ' so the lowest key is served first.
                            For l = 0 To intDemp - 2
                                For m = l + 1 To intDemp - 1
                                    If arrSingleDemp(l).dblTmV > arrSingleDemp(m).dblTmV Then
                                        holder = arrSingleDemp(l)
                                        arrSingleDemp(l) = arrSingleDemp(m)
                                        arrSingleDemp(m) = holder
                                    End If
                                Next
                            Next

                            ' j is reused here to count the distinct keys and then to index
                            ' groups. For example, keys 4, 6, 6 give 2 groups sized {1, 2}.
                            j = 1
                            For l = 1 To intDemp - 1
                                If arrSingleDemp(l).dblTmV <> arrSingleDemp(l - 1).dblTmV Then j += 1
                            Next

                            Dim arrDVP(j - 1) As Short
                            j = 0


                            For m = 0 To intDemp - 1
                                arrDVP(j) = arrDVP(j) + 1
                                If m < intDemp - 1 AndAlso arrSingleDemp(m).dblTmV <> arrSingleDemp(m + 1).dblTmV Then j += 1
                            Next

                            l = 0
                            j = 0

                            ' Consumers are copied in sorted order into their group, and a new
                            ' group starts whenever the key changes. j ends as the index of the
                            ' last group.
                            For m = 0 To intDemp - 1
                                If l = 0 Then ReDim arrDemp(j).arrNum(arrDVP(j) - 1)
                                arrDemp(j).arrNum(l) = arrSingleDemp(m).intNum
                                arrDemp(j).intCount = arrDemp(j).intCount + 1
                                arrDemp(j).intSum = arrDemp(j).intSum + arrSingleDemp(m).intFC
                                arrDemp(j).dblSum += arrSingleDemp(m).dblVolm * arrSingleDemp(m).intFC * ColomnMul(arrSingleDemp(m).intNum)

                                l = l + 1
                                If m < intDemp - 1 AndAlso arrSingleDemp(m).dblTmV <> arrSingleDemp(m + 1).dblTmV Then
                                    j = j + 1
                                    l = 0
                                End If
                            Next
                        End If

                        If intDemp > 1 Then

                            tDempMoney = tPoyasMoney
                            Dim p As Short

                            ' Groups are served in order from the remaining supply. The first
                            ' group that cannot be covered has all its multipliers scaled by
                            ' remaining / demand. For example, supply 10 with group demands 4 and
                            ' 8 leaves 6, so the second group is scaled by 0.75.
                            For l = 0 To j 'MULTIPLE
                                If arrDemp(l).dblSum <= tDempMoney Then
                                    'проверка на норм пояс
                                    tDempMoney -= arrDemp(l).dblSum
                                Else


                                    Dim dblMul As Single = tDempMoney / arrDemp(l).dblSum
                                    For p = 0 To arrDemp(l).intCount - 1
                                        ColomnMul(arrDemp(l).arrNum(p)) = ColomnMul(arrDemp(l).arrNum(p)) * dblMul
                                    Next

                                End If
                            Next
                        Else
                            ' A single consumer is scaled by supply over its unscaled demand. For
                            ' example, supply 6 with volume 2 × 4 buildings gives a factor of
                            ' 0.75.
                            ColomnMul(arrSingleDemp(0).intNum) = ColomnMul(arrSingleDemp(0).intNum) * (tPoyasMoney / (arrSingleDemp(0).dblVolm * arrSingleDemp(0).intFC))

                        End If
                        ' One ware is adjusted per pass and the scan restarts, since the change
                        ' alters other wares' balances. Leaving the loop here also makes the reuse
                        ' of j as a group index harmless.
                        norm = False
                        Exit For
                    End If
                End If
                j += 1
            Next
            If k > 100 Or norm Then Exit For 'если хотя бы одно условие подходит прерываем цикл
        Next k
    End Sub

    ''' <summary>
    ''' Sets _NotWork from the balance of ware 2013 and, when needed, ware 2053. Along the way it
    ''' sets 2013's MakeFactPerMinute, except when 2013 is a SubProduct made more slowly than it is
    ''' used, which exits before any assignment. If 2013 is absent, the complex works.
    ''' </summary>
    Sub ComputeMake()
        If Me._Ware.ContainsKey(2013) Then
            Dim sPrv As tProduct = CType(Me._Ware(2013), tProduct)
            ' A SubProduct that is made more slowly than it is used stops the complex at once.
            If sPrv.Type = tProduct.WareType.SubProduct And sPrv.MakePerMinute < sPrv.UsePerMinute Then
                Me._NotWork = True
                Exit Sub
            Else
                Select Case sPrv.Type
                    Case tProduct.WareType.Resource
                        sPrv.MakeFactPerMinute = sPrv.MakePerMinute
                        Me._NotWork = False
                        Exit Sub
                    Case tProduct.WareType.SubProduct
                        ' When 2013 is a SubProduct, 2053 must also be in _Ware, otherwise sPr is
                        ' Nothing and the next line throws.
                        Dim sPr As tProduct = CType(Me._Ware(2053), tProduct)
                        If sPr.Type = tProduct.WareType.Resource Then
                            sPrv.MakeFactPerMinute = sPrv.MakePerMinute
                            Me._NotWork = False
                            Exit Sub
                        ElseIf sPr.UsePerMinute < sPr.MakePerMinute Then
                            sPrv.MakeFactPerMinute = sPrv.MakePerMinute
                            Me._NotWork = False
                            Exit Sub
                        Else
                            ' When 2053 is used at least as fast as it is made, 2013's actual rate
                            ' is scaled by 2053's supply over its use. For example, Make 10, 2053
                            ' Use 5 and Make 4 give 8, which is not below a use of 8, so the
                            ' complex works.
                            sPrv.MakeFactPerMinute = (sPrv.MakePerMinute / sPr.UsePerMinute) * sPr.MakePerMinute
                        End If
                    Case tProduct.WareType.Product
                        sPrv.MakeFactPerMinute = sPrv.MakePerMinute
                        Me._NotWork = False
                        Exit Sub
                End Select
                If sPrv.MakeFactPerMinute < sPrv.UsePerMinute Then
                    Me._NotWork = True
                Else
                    Me._NotWork = False
                End If
            End If
        Else
            Me._NotWork = False
        End If

    End Sub
    ''' <summary>
    ''' Gathers, without duplicates by ID, the inputs other than 2013 of every building that
    ''' produces 2053. Every building must have a Product for the filter to run.
    ''' </summary>
    Private Sub ComputeCrist(ByVal cr As tProduct)
        Dim i As Integer, l As Integer

        Dim tmp As New tFactoriesCollection
        For i = 0 To Me._Factories.Count - 1
            If Me._Factories(i).Product.ID = 2053 Then
                tmp.Add(Me.Factories(i))
            End If
        Next

        Dim chh As New Hashtable
        For i = 0 To tmp.Count - 1
            For l = 0 To tmp(i).Resources.Count - 1
                If tmp(i).Resources(l).ID <> 2013 Then
                    If Not chh.ContainsKey(tmp(i).Resources(l).ID) Then chh.Add(tmp(i).Resources(l).ID, tmp(i).Resources(l))
                End If
            Next
        Next
        Dim pr As tProduct
        For Each pr In chh.Values
            If pr.ID = 2033 AndAlso pr.Type <> tProduct.WareType.Resource Then
                If pr.UsePerMinute > pr.MakePerMinute Then
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Builds a text report: the name, then the Product, SubProduct and Resource lines, each
    ''' indented two spaces, then totals for income, spending (shown only when above zero), cost and
    ''' payback time.
    ''' </summary>
    Public Function ToString2() As String
        Dim prstr, crstr, respstr As String, pr As tProduct
        Dim ret As String = String.Format("{0}{1}", Me.Name, vbCrLf)
        prstr = ""
        crstr = ""
        respstr = ""

        For Each pr In _Ware.Values
            Select Case pr.Type
                Case tProduct.WareType.Product
                    prstr &= String.Format("{0}{1}", Space(2), pr.ToString2)
                Case tProduct.WareType.SubProduct
                    crstr &= String.Format("{0}{1}", Space(2), pr.ToString2)
                Case tProduct.WareType.Resource
                    respstr &= String.Format("{0}{1}", Space(2), pr.ToString2)
            End Select
        Next
        ' A section heading is added only when the section has lines, but each section is still
        ' followed by a line break, so an empty one leaves a blank line.
        If prstr.Length > 0 Then prstr = String.Format("{1}Продукты:{0}{2}", vbCrLf, Space(2), prstr)
        If crstr.Length > 0 Then crstr = String.Format("{1}Промежуточные продукты:{0}{2}", vbCrLf, Space(2), crstr)
        If respstr.Length > 0 Then respstr = String.Format("{1}Ресурсы:{0}{2}", vbCrLf, Space(2), respstr)

        ret &= String.Format("{1}{0}{2}{0}{3}{0}", vbCrLf, prstr, crstr, respstr)
        ' "#,##0" groups thousands with the current culture's separator and drops decimals, so
        ' 1234567 prints as 1,234,567 under an English culture.
        ret &= String.Format("{0}Всего доход: {1} кр/час{2}", Space(2), Format(Me.FullProfit, "#,##0"), vbCrLf)
        If FullBay > 0 Then ret &= String.Format("{0}Всего расходы: {1} кр/час{2}", Space(2), Format(Me.FullBay, "#,##0"), vbCrLf)
        ret &= String.Format("{0}Всего стоимость: {1} кр{2}", Space(2), Format(Me.FullPrice, "#,##0"), vbCrLf)
        ret &= String.Format("{0}Время окупаемости: {1} {2}", Space(2), Me.Time, vbCrLf)
        Return ret
    End Function

    ''' <summary>
    ''' Writes the whole complex with BinaryFormatter. Only the name, action, ID and building list
    ''' are stored, so a loaded copy needs Initialize before use.
    ''' </summary>
    Sub SaveAsTemplate(ByVal FileName As String)
        Dim fstr As New System.IO.FileStream(FileName, IO.FileMode.OpenOrCreate, IO.FileAccess.Write, IO.FileShare.Read)
        Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
        bf.Serialize(fstr, Me)
        fstr.Close()
        bf = Nothing
    End Sub

#End Region
End Class
