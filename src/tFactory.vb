' Describes one factory type loaded from its row in table 0 of mdlMain.DB, and tracks how many
' copies of it a complex holds. The constructor reads the row once. Count then scales warehouse,
' resource use and product totals by the change from the previous count, using BaseRes as the
' figures for one factory. RefreshLng rereads only the language-dependent text and relabels the
' TreeNode. tMine derives its cycle and output from a yield and stores its ID as base ID times
' 1000 plus yield, which RefreshLng and Yeld reverse; tFactoriesCollection holds factories and
' finds them by that ID.
Imports System.Windows.Forms
Imports System.ComponentModel
<Serializable()> _
Public Class tFactory

    Private _ID As Integer
    Private _Name As String = ""
    Private _Mul As Integer
    Private _Rase As String = ""
    Private _Size As Integer
    Private _Price As Integer
    Private _Notoriety As String = ""
    Private _Product As tProduct
    Private _ProdCount As Integer
    Private _MakePerMinute As Single
    Private _Resources As tProductsCollection
    Private _ShipYards As String = ""
    Private _Cicle As Integer
    Private _Description As String = ""
    Private _WareHouse As Integer

    ''' <summary>
    ''' Figures for one factory, taken by ToArray after the per-minute values are set. Count,
    ''' ResetData and ComputeBasePrice read it, while _Resources holds the totals for all copies.
    ''' </summary>
    Private BaseRes() As tProduct 'Hidden for propertygrid viewer

    ''' <summary>
    ''' Stays 0 until Count is assigned, so the scaled getters return 0 until then even though
    ''' _Resources already holds one factory's figures.
    ''' </summary>
    Private _Count As Integer = 0
    ''' <summary>
    ''' Not serialized, so a deserialized factory has no node until RefreshLng builds one in its
    ''' Nothing branch.
    ''' </summary>
    <NonSerialized()> Private _Node As TreeNode = Nothing

    Public Sub RefreshLng()
        Dim id As Integer = _ID
        Dim PostPend As String = ""
        ' For product ID 2023 or 2033 the stored ID is base ID times 1000 plus yield. The base ID
        ' is recovered for the row lookup and the yield is appended to the name, e.g. ID 5019 with
        ' yield 19 gives base 5 and " (x19)".
        If Not Product Is Nothing AndAlso (Product.ID = 2023 Or Product.ID = 2033) Then
            id = CInt((_ID - DirectCast(Me, tMine).Yeld) / 1000)
            PostPend = String.Format(" (x{0})", DirectCast(Me, tMine).Yeld)
        End If
        Dim res() As DataRow = mdlMain.DB.Tables(0).Select("ID=" & id)
        If mdlMain.CFG.Language = config.lng.Eng Then
            _Name = CStr(res(0)(1))
            _ShipYards = CStr(res(0)(14))
        Else
            _Name = CStr(res(0)(2))
            _ShipYards = CStr(res(0)(15))
        End If
        _Name &= PostPend

        _Rase = mdlMain.GetRaseString(CByte(res(0)(3)))
        _Notoriety = mdlMain.GetNotorietyString(CByte(res(0)(6)), CByte(res(0)(3)))

        ' Builds the node again when it was lost to serialization; otherwise it only relabels it
        ' as count, x and name, e.g. "3xName".
        If _Node Is Nothing Then
            _Node = New TreeNode(String.Format("{0}" & "x" & "{1}", _Count, Me._Name))
            _Node.Tag = New MyTag(_ID, MyTag.eType.Factory)
            _Node.ImageIndex = CByte(res(0)(3)) + 8
            _Node.SelectedImageIndex = _Node.ImageIndex
        Else
            _Node.Text = String.Format("{0}" & "x" & "{1}", _Count, Me._Name)
        End If

        ' Factories built with a cycle of 0 have no product or resources, so the ware refresh is
        ' skipped. bRes and Resources are walked by the same index because BaseRes was taken from
        ' Resources in the same order.
        If Not Product Is Nothing Then
            Product.RefreshLng()
            For i As Integer = 0 To bRes.Length - 1
                bRes(i).RefreshLng()
                Resources(i).RefreshLng()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads the row once: column 1 or 2 for the name by language, and column 3 for both the Rase
    ''' text and the node image offset. An ID with no row leaves res empty, and res(0) throws.
    ''' </summary>
    Public Sub New(ByVal id As Integer)
        _ID = id

        Dim res() As DataRow = mdlMain.DB.Tables(0).Select("ID=" & id)

        If mdlMain.CFG.Language = config.lng.Eng Then
            _Name = CStr(res(0)(1))
        Else
            _Name = CStr(res(0)(2))
        End If

        _Rase = mdlMain.GetRaseString(CByte(res(0)(3)))
        _Size = CInt(res(0)(4))
        _Price = CInt(res(0)(5))
        _Notoriety = mdlMain.GetNotorietyString(CByte(res(0)(6)), CByte(res(0)(3)))

        _Cicle = CInt(res(0)(7))
        ' A cycle of 0 leaves Product, Resources and BaseRes as Nothing, which the Product checks
        ' in RefreshLng and Count rely on.
        If _Cicle > 0 Then
            _ProdCount = CInt(res(0)(9))

            _WareHouse = CInt(res(0)(10))

            _Product = New tProduct(CInt(res(0)(8)), CInt(res(0)(9)), CInt(res(0)(10)))
            _Product.Type = tProduct.WareType.Product
            ' Output per cycle scaled by 60, e.g. 10 units over a cycle of 300 gives 2.
            _MakePerMinute = _ProdCount / _Cicle * 60
            _Product.MakeFactPerMinute = _MakePerMinute
            ' Columns 11 to 13 hold parallel Integer arrays of resource ID, amount per cycle and
            ' storage volume, so index i in each describes one resource.
            Dim id_res() As Integer = DirectCast(res(0)(11), Integer())
            Dim ResCounts() As Integer = DirectCast(res(0)(12), Integer())
            Dim storVolume() As Integer = DirectCast(res(0)(13), Integer())
            _Resources = New tProductsCollection
            For i As Integer = 0 To id_res.Length - 1
                Dim idx As Integer = _Resources.Add(New tProduct(id_res(i), ResCounts(i), storVolume(i)))
                _Resources(idx).UsePerMinute = _Resources(idx).Count / _Cicle * 60
                _Resources(idx).Type = tProduct.WareType.Resource
            Next
            ' Snapshot of the one-factory figures, taken before any Count change adds to
            ' _Resources.
            BaseRes = _Resources.ToArray
        Else
            _Product = Nothing
            _Resources = Nothing
            BaseRes = Nothing
        End If

        If mdlMain.CFG.Language = config.lng.Eng Then
            _ShipYards = CStr(res(0)(14))
        Else
            _ShipYards = CStr(res(0)(15))
        End If

        _Description = CStr(res(0)(16))
        _Mul = CInt(res(0)(17))

        ' The first label has no count prefix; the Count setter switches it to the count-x-name
        ' form.
        _Node = New TreeNode(String.Format("{0}", _Name))
        _Node.ImageIndex = CByte(res(0)(3)) + 8
        _Node.SelectedImageIndex = _Node.ImageIndex


        _Node.Tag = New MyTag(_ID, MyTag.eType.Factory)
    End Sub

    ''' <summary>
    ''' This getter and the ones below it multiply one factory's figure by _Count, so they read 0
    ''' before Count is first set.
    ''' </summary>
    <Browsable(False)> Public ReadOnly Property WareHouse() As Single
        Get
            Return _WareHouse * _Count
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property ProdCount() As Integer
        Get
            Return _ProdCount * _Count
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property MakePerMinute() As Single
        Get
            Return _MakePerMinute * _Count
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property Mul() As Integer
        Get
            Return _Mul
        End Get
    End Property

    <Browsable(False)> Public Overridable ReadOnly Property ID() As Integer
        Get
            Return _ID
        End Get
    End Property

    <Description("Название фабрики"), Browsable(True), DisplayName("Название"), Category("Общие"), [ReadOnly](True)> Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    <Browsable(False)> Public ReadOnly Property Rase() As String
        Get
            Return _Rase
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property Size() As Integer
        Get
            Return _Size
        End Get
    End Property

    ''' <summary>
    ''' Widened to Long before the multiply, so a large price times count doesn't overflow Integer.
    ''' </summary>
    <Browsable(False)> Public ReadOnly Property Price() As Long
        Get
            Return CLng(_Price) * _Count
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property Notoriety() As String
        Get
            Return _Notoriety
        End Get
    End Property

    <Browsable(False)> Public Property Product() As tProduct
        Get
            Return _Product
        End Get
        Set(ByVal Value As tProduct)
            _Product = Value
        End Set
    End Property

    <Browsable(False)> Public ReadOnly Property Resources() As tProductsCollection
        Get
            Return _Resources
        End Get
    End Property

    ''' <summary>
    ''' Returns the BaseRes array itself, so changes to its items alter the one-factory figures.
    ''' </summary>
    <Browsable(False)> Public ReadOnly Property bRes() As tProduct()
        Get
            Return BaseRes
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property ShipYards() As String
        Get
            Return _ShipYards
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property Cicle() As Integer
        Get
            Return _Cicle
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property Description() As String
        Get
            Return _Description
        End Get
    End Property

    <Browsable(False), DisplayName("Количество"), Description("Количество фабрик в комплексе")> Public Property Count() As Integer
        Get
            Return _Count
        End Get
        Set(ByVal Value As Integer)
            ' Adds the change in count times the one-factory figure to each total. An old count of
            ' 0 is treated as 1 because the constructor leaves one factory's worth in place: going
            ' from 0 to 3 adds 2 x base, giving 3 x base, and going from 3 to 5 adds 2 x base
            ' more.
            If Not _Product Is Nothing Then
                For i As Integer = 0 To _Resources.Count - 1
                    _Resources(i).UsePerMinute += (Value - IIf(_Count = 0, 1, _Count)) * BaseRes(i).UsePerMinute
                    _Resources(i).WareHouse += (Value - IIf(_Count = 0, 1, _Count)) * BaseRes(i).WareHouse
                Next
                _Product.WareHouse += (Value - IIf(_Count = 0, 1, _Count)) * _WareHouse
            End If
            _Count = Value
            ' _Node comes from the constructor, or from RefreshLng after deserialization.
            _Node.Text = String.Format("{0}" & "x" & "{1}", _Count, Me._Name)
            If Not _Product Is Nothing Then
                Product.ComputeBasePrice()
            End If
        End Set
    End Property

    <Browsable(False)> Public Property Node() As TreeNode
        Get
            Return _Node
        End Get
        Set(ByVal Value As TreeNode)
            _Node = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets the cycle, output and first resource directly, without regard to Count, so it fits a
    ''' freshly built factory such as the one in tMine's constructor. The tag is rebuilt so that it
    ''' carries the new ID, and BaseRes is taken again from the changed resources.
    ''' </summary>
    Protected Sub SetBaseParams(ByVal cic As Integer, ByVal ProdCount As Integer, ByVal rescount As Integer, ByVal NewId As Integer)
        _ID = NewId
        _Node.Tag = New MyTag(_ID, MyTag.eType.Factory)
        _Cicle = cic
        _Product.Count = ProdCount
        _ProdCount = ProdCount
        _MakePerMinute = _ProdCount / _Cicle * 60
        _Resources(0).Count = rescount
        _Resources(0).UsePerMinute = _Resources(0).Count / _Cicle * 60

        BaseRes = _Resources.ToArray
    End Sub

    ''' <summary>
    ''' Changes the cycle of a factory that is already counted by adding the per-minute difference
    ''' times Count to the totals, and the difference for one factory to BaseRes. The difference
    ''' uses the old _Cicle and the old BaseRes(0).Count, so those two are assigned last.
    ''' </summary>
    Protected Sub SetBaseParams2(ByVal cic As Integer, ByVal ProdCount As Integer, ByVal rescount As Integer, ByVal NewId As Integer)
        _ID = NewId
        _Node.Tag = New MyTag(_ID, MyTag.eType.Factory)
        _Product.Count = ProdCount
        _ProdCount = ProdCount
        _MakePerMinute = _ProdCount / cic * 60
        ' _Resources(0) gets the per-minute difference times Count and BaseRes(0) gets it once,
        ' e.g. changing from 6 per cycle 61 to 12 per cycle 62 adds about 5.71 per factory.
        _Resources(0).UsePerMinute += (rescount / cic - BaseRes(0).Count / _Cicle) * 60 * Me.Count
        BaseRes(0).UsePerMinute += (rescount / cic - BaseRes(0).Count / _Cicle) * 60
        BaseRes(0).Count = rescount
        _Cicle = cic
    End Sub

    ''' <summary>
    ''' Recomputes warehouse totals directly as _Count times the one-factory values rather than by
    ''' difference. It needs a factory that has a product and resources.
    ''' </summary>
    Public Sub ResetData()
        _Product.WareHouse = CInt(WareHouse)
        For i As Integer = 0 To _Resources.Count - 1
            _Resources(i).WareHouse = _Count * BaseRes(i).WareHouse
        Next
    End Sub

    ''' <summary>
    ''' Input cost per unit of output: each resource's BasePrice times its one-factory amount per
    ''' cycle, divided by the units made per cycle. For example, 6 units at 10 for 3 units of output
    ''' gives 20.
    ''' </summary>
    Public Function ComputeBasePrice() As Single
        Dim res As Single = 0
        For i As Integer = 0 To _Resources.Count - 1
            res += _Resources(i).BasePrice * BaseRes(i).Count / _ProdCount
        Next
        Return res
    End Function

    Public Sub PatchID(ByVal newid As Integer)
        _ID = newid
    End Sub

    Public Enum eFactoryType As Byte
        S = 1
        M = 2
        L = 5
        XL = 10
    End Enum
End Class

''' <summary>
''' A factory whose cycle and output come from a yield value, with the yield folded into its ID.
''' </summary>
<Serializable()> Public Class tMine
    Inherits tFactory

    Private _Yeld As Integer

    Public Sub New(ByVal id As Integer, ByVal yeld As Integer)
        MyBase.New(id)
        Dim cic As Integer
        _Yeld = yeld
        Dim SlowDown As Integer
        ' SlowDown is 6 or 24 for the two product IDs and stays 0 for any other.
        If Product.ID = 2023 Then
            SlowDown = 6
        End If
        If Product.ID = 2033 Then
            SlowDown = 24
        End If

        ' Integer division; the loop then adds whole cycles until the span reaches 60 and adds Mul
        ' for each cycle. For example, SlowDown 6 and yield 9 give 600\10+1 = 61 with one Mul,
        ' while yield 19 gives 31, then 62 with 2 x Mul.
        cic = 25 * SlowDown * 4 \ (_Yeld + 1) + 1
        Dim crycic As Integer = cic
        Dim res As Integer = Me.Mul
        Do While crycic < 60
            crycic += cic
            res += Me.Mul
        Loop
        Name += String.Format(" (x{0})", _Yeld)
        ' ID is still the base row ID here, so the new ID is e.g. 5 x 1000 + 19 = 5019, and
        ' resource use is output times SlowDown.
        SetBaseParams(crycic, res, res * SlowDown, ID * 1000 + _Yeld)
    End Sub

    <Description("Содержание астероида"), Category("Общие"), Browsable(True), DisplayName("Содержание"), RefreshProperties(RefreshProperties.All)> Public Property Yeld() As Integer
        Get
            Return _Yeld
        End Get
        Set(ByVal Value As Integer)
            ' Only 1 to 254 are applied; any other value is ignored without notice.
            If Value > 0 And Value < 255 Then
                Dim MineId As Integer = CInt((ID - _Yeld) / 1000)
                Dim SaveID As Integer = Me.ID
                ' Looks in the current complex for a mine of the same base ID at the requested
                ' yield.
                Dim fact As tFactory = mdlMain.Complexes.GetComplex(CType(mdlMain.CurComplex.Tag, MyTag).index).GetFactory(MineId * 1000 + Value)


                ' Another mine at the new yield already exists in the complex, so this mine's count
                ' is merged into it and this mine is removed without changing _Yeld.
                If Not fact Is Nothing AndAlso fact IsNot Me Then
                    fact.Count += Count
                    fact.Product.OnBasePriceChanged()
                    mdlMain.Complexes.GetComplex(CType(mdlMain.CurComplex.Tag, MyTag).index).ComputeMake()
                    mdlMain.Complexes.GetComplex(CType(mdlMain.CurComplex.Tag, MyTag).index).RemoveFactory(Me)
                    Node.Remove()
                    fact = Nothing
                    Exit Property
                End If

                ' Same cycle derivation as the constructor, but SetBaseParams2 applies it as a
                ' difference because Count may already be nonzero.
                _Yeld = Value
                Dim cic As Integer
                Dim SlowDown As Integer
                If Product.ID = 2023 Then
                    SlowDown = 6
                End If
                If Product.ID = 2033 Then
                    SlowDown = 24
                End If
                cic = 25 * SlowDown * 4 \ (_Yeld + 1) + 1
                Dim crycic As Integer = cic
                Dim res As Integer = Me.Mul
                Do While crycic < 60
                    crycic += cic
                    res += Me.Mul
                Loop
                SetBaseParams2(crycic, res, res * SlowDown, MineId * 1000 + _Yeld)
                ' The complex is given the ID this mine held before the change.
                mdlMain.Complexes.GetComplex(CType(mdlMain.CurComplex.Tag, MyTag).index).PatchID(SaveID)
                ' The name is read from column 1 plus the Language value, then the new yield
                ' suffix is appended.
                Name = mdlMain.DB.Tables(0).Select("ID=" & MineId)(0)(1 + mdlMain.CFG.Language) & String.Format(" (x{0})", _Yeld)
                Node.Text = String.Format("{0}" & "x" & "{1}", Count, Name)
                ' Recomputed after SetBaseParams2 so that it uses the new BaseRes(0) amount and
                ' _ProdCount.
                Product.BasePrice = Me.ComputeBasePrice()
            End If
        End Set
    End Property

End Class

<Serializable()> Public Class tFactoriesCollection
    Inherits System.Collections.CollectionBase

    Public Default Property Item(ByVal index As Integer) As tFactory
        Get
            Return Me.InnerList(index)
        End Get
        Set(ByVal Value As tFactory)
            Me.InnerList(index) = Value
        End Set
    End Property

    Public Function Add(ByVal Value As tFactory) As Integer
        Return Me.InnerList.Add(Value)
    End Function

    ''' <summary>
    ''' Linear scan that returns the first factory whose ID matches, or -1; mines match by their
    ''' composite ID.
    ''' </summary>
    Public Function IndexOf(ByVal id As Integer) As Integer
        For i As Integer = 0 To Me.Count - 1
            If Me.Item(i).ID = id Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Returns the stored factory references in an Object array, unlike
    ''' tProductsCollection.ToArray, which calls Clone.
    ''' </summary>
    Public Function ToArray() As Object()
        Return Me.InnerList.ToArray
    End Function

End Class
