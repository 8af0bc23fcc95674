''' <summary>
''' Models one ware as Product, SubProduct or Resource, with its price, the factories that make it
''' and the resources those factories consume. SetFactory and ClearFactory keep the factory and
''' resource tables in step and subscribe or unsubscribe ComputeBasePrice to each resource's
''' BasePriceChanged event. ComputeBasePrice sets BasePrice to the output-weighted average of the
''' factories' base prices, and the setter raises BasePriceChanged in turn, so a price change moves
''' on to every ware built from this one. Rates, profit and the purchase decision derive from the
''' type and the factory sums, and ToString2 turns them into a text summary.
''' </summary>
<Serializable()> Public Class tProduct
	Inherits tWare

	Private _Count As Integer
	Private _Price As Single
	Private _BasePrice As Single
	Private _WareHouse As Integer
	Private _UsePerMinute As Single
	Private _MakeFactPerMinute As Single
	Private _Type As WareType = WareType.None
	Private _NPCTrade As Boolean = True

	''' <summary>
	''' The copy gets empty factory and resource tables and the default NPCTrade; BasePrice is
	''' copied from the getter, so a ware that must be bought passes its averaged or market price.
	''' </summary>
	Public Overloads Function Clone() As tProduct
		Dim NP As New tProduct(ID, _Count, _WareHouse)
		NP.UsePerMinute = UsePerMinute

		NP.BasePrice = BasePrice
		NP.Price = Price
		NP.Type = Type
		Return NP
	End Function

	Public Property Type() As WareType
		Get
			Return _Type
		End Get
		Set(ByVal Value As WareType)
			' A Resource is never made here, so its stored make rate is cleared.
			_Type = Value
			Select Case _Type
				Case WareType.Resource
					_MakeFactPerMinute = 0

				Case WareType.Product

				Case WareType.SubProduct
			End Select


		End Set
	End Property

	''' <summary>
	''' These tables are not serialized, so after deserialization they are Nothing. ClearFactory,
	''' SetFactory, ComputeBasePrice, MakePerMinute and ToString2 recreate them before use.
	''' </summary>
	<NonSerialized()> Private _fabs As New Hashtable
	<NonSerialized()> Private _res As New Hashtable

	Public ReadOnly Property MakePerMinute() As Single
		Get
			' Sums the output of every registered factory; a Resource reports 0 however many
			' factories it has.
			If _Type = WareType.Resource Then
				Return 0
			End If
			Dim T As Single = 0
			Dim p As tFactory
			If _fabs Is Nothing Then _fabs = New Hashtable

			For Each p In _fabs.Values
				T += p.MakePerMinute
			Next p

			Return T

		End Get
	End Property

	Public Property MakeFactPerMinute() As Single
		Get
			If _Type = WareType.Resource Then
				Return 0
			End If
			' Ware 2013 uses the stored rate set through the setter; every other ware takes the
			' live factory sum.
			If ID = 2013 Then
				Return _MakeFactPerMinute
			Else
				Return MakePerMinute
			End If
		End Get
		Set(ByVal Value As Single)
			_MakeFactPerMinute = Value
		End Set
	End Property

	Public Property UsePerMinute() As Single
		Get
			' A Product is never consumed inside the complex, so it reports 0 whatever was stored.
			Return CType(IIf(_Type = WareType.Product, 0, _UsePerMinute), Single)
		End Get
		Set(ByVal Value As Single)
			_UsePerMinute = Value
		End Set
	End Property

	Public Property Count() As Integer
		Get
			Return _Count
		End Get
		Set(ByVal Value As Integer)
			_Count = Value
		End Set
	End Property

	Public ReadOnly Property Factories() As Hashtable
		Get
			Return _fabs
		End Get
	End Property

	Public ReadOnly Property Resources() As Hashtable
		Get
			Return _res
		End Get
	End Property

	Public ReadOnly Property AVGBasePrice() As Single
		Get
			Select Case ID
				Case 2053, 2013
					Return _BasePrice
				Case Else
					' Blends the made share at base price with the bought share at market price,
					' e.g. make 2, use 5, base 100, price 200: (2*100 + 3*200)/5 = 160.
					Return (MakeFactPerMinute * _BasePrice + (UsePerMinute - MakeFactPerMinute) * _Price) / UsePerMinute
			End Select
		End Get
	End Property

	Public Property Price() As Single
		Get
			Return _Price
		End Get
		Set(ByVal Value As Single)
			' Clamps the price to the range 0 to MaxPrice.
			If Value < 0 Then
				Value = 0
			End If
			If Value > MaxPrice Then
				Value = MaxPrice
			End If
			_Price = Value
		End Set
	End Property

	Public Property BasePrice() As Single
		Get
			' A Resource costs its market price; a ware that must be bought uses the averaged or
			' the market price, depending on CFG.BasePriceWithMake.
			If _Type = WareType.Resource Then
				Return _Price
			ElseIf NeedBay Then
				Return CType(IIf(CFG.BasePriceWithMake, AVGBasePrice, Price), Single)
			Else
				Return _BasePrice
			End If
		End Get
		Set(ByVal Value As Single)
			' Raising the event here is what makes products that use this ware recompute their own
			' base price.
			_BasePrice = Value
			OnBasePriceChanged()
		End Set
	End Property

	''Profit
	Public ReadOnly Property ProfitValue() As Integer
		Get
			' Surplus per minute times 60 times the margin, truncated by Fix, e.g. make 5, use 2,
			' price 150, base 100: 3*60*50 = 9000 per hour; no surplus or a zero price gives 0.
			If MakeFactPerMinute - UsePerMinute <= 0 Then
				Return 0
			End If
			Return CType(IIf(_Price > 0, Fix((MakeFactPerMinute - UsePerMinute) * 60 * (_Price - _BasePrice)), 0), Integer)
		End Get
	End Property

	Public ReadOnly Property NeedBay() As Boolean
		Get
			' A None type matches no case and yields False.
			Select Case Type
				Case WareType.Product : Return False
				Case WareType.Resource : Return True
				Case WareType.SubProduct
					' Ware 2053 and ware 2013 are never flagged for purchase.
					Return (MakeFactPerMinute < UsePerMinute) And (ID <> 2053) And (ID <> 2013)
			End Select
		End Get
	End Property

	Public Property WareHouse() As Integer
		Get
			Return _WareHouse
		End Get
		Set(ByVal Value As Integer)
			_WareHouse = Value
		End Set
	End Property

	Public Property NPCTrade() As Boolean
		Get
			Return _NPCTrade
		End Get
		Set(ByVal Value As Boolean)
			' A Resource is always open to NPC trade.
			If _Type = WareType.Resource Then
				Value = True
			End If
			_NPCTrade = Value
		End Set
	End Property

	Public Sub ClearFactory(ByVal f As tFactory)
		Dim IsNoHave As Boolean
		If _fabs Is Nothing Then _fabs = New Hashtable
		If _res Is Nothing Then _res = New Hashtable
		' A resource is dropped only when no other registered factory uses it, so a resource that
		' two factories share stays subscribed.
		If _fabs.ContainsKey(f.ID) Then
			Dim i As Integer
			For i = 0 To f.Resources.Count - 1
				IsNoHave = True
				Dim p As tFactory
				For Each p In _fabs.Values
					If p.ID <> f.ID Then
						Dim em As Integer

						For em = 0 To p.Resources.Count - 1
							If f.Resources(i).ID = p.Resources(em).ID Then
								IsNoHave = False
								' One match is enough, so the search leaves both loops at once.
								GoTo exit1
							End If
						Next em

					End If
				Next p
exit1:

				If IsNoHave Then
					_res.Remove(f.Resources(i).ID)

					RemoveHandler f.Resources(i).BasePriceChanged, New BasePriceChangedEventHandler(AddressOf ComputeBasePrice)
				End If
			Next i

			' The factory leaves the table only after its resources have been checked, so the scan
			' above skips it by ID rather than by absence.
			_fabs.Remove(f.ID)
		End If
		' Runs even when the factory was not registered.
		ComputeBasePrice()
	End Sub

	Public Sub SetFactory(ByVal f As tFactory)
		If _fabs Is Nothing Then _fabs = New Hashtable
		If _res Is Nothing Then _res = New Hashtable

		' A factory already registered under the same ID is ignored, so a resource is never
		' subscribed twice.
		If Not _fabs.ContainsKey(f.ID) Then
			f.Product = Me
			_fabs.Add(f.ID, f)

			Dim i As Integer
			For i = 0 To f.Resources.Count - 1
				If Not _res.ContainsKey(f.Resources(i).ID) Then
					_res.Add(f.Resources(i).ID, f.Resources(i))
					' Each new resource's BasePriceChanged now triggers this ware's recalculation.
					AddHandler f.Resources(i).BasePriceChanged, New BasePriceChangedEventHandler(AddressOf ComputeBasePrice)
				End If
			Next i
			ComputeBasePrice()
		End If
	End Sub


	Public Delegate Sub BasePriceChangedEventHandler()
	Public Event BasePriceChanged As BasePriceChangedEventHandler

	Public Delegate Sub MakeFactPerMinuteChangedEventHandler()
	Public Event MakeFactPerMinuteChanged As MakeFactPerMinuteChangedEventHandler

	''Пересчитать базовую цену
	Public Sub ComputeBasePrice()
		' E.g. factories making 2 and 3 per minute at base prices 100 and 200 give (200 + 600)/5 =
		' 160.
		If _fabs Is Nothing Then _fabs = New Hashtable
		If Type = WareType.Resource Then Exit Sub

		Dim F As tFactory
		Dim mbp, mp, MakeSumBasePrice As Single
		mp = 0 : MakeSumBasePrice = 0
		For Each F In _fabs.Values
			mp += F.MakePerMinute
			MakeSumBasePrice += F.MakePerMinute * F.ComputeBasePrice
		Next
		' With no factories mp is 0 and the Single division gives NaN; the comparison below is
		' then False, so BasePrice is left as it was.
		mbp = MakeSumBasePrice / mp

		' The tolerance skips tiny changes, so the setter and its event only fire on a real
		' change.
		If Math.Abs(BasePrice - mbp) > 0.0000001 Then
			BasePrice = mbp
		End If
	End Sub

	Public Sub ClearBasePrice()
		' Clears the stored value without raising BasePriceChanged.
		_BasePrice = 0
	End Sub
	Public Sub OnBasePriceChanged()
		RaiseEvent BasePriceChanged()
	End Sub

	Public Overloads Function ToString2() As String
		' Builds an indented block: one income, purchase or fully-consumed line chosen by type and
		' NeedBay, then one line per factory for non-resources.
		Dim s As String = String.Format("{0}{1}", Space(2), Name)
		Dim F As tFactory
		If _fabs Is Nothing Then _fabs = New Hashtable
		Select Case _Type
			Case WareType.Product
				s &= String.Format(" (Доход от продажи: {0} шт/час по {1} кр = {2} кр/час){3}", _
				Format(MakePerMinute * 60, "#,##0.#0"), _
				Format(Price, "#,##0"), Format(ProfitValue, "#,##0"), ControlChars.NewLine)
			Case WareType.SubProduct
				If Not NeedBay Then
					If ProfitValue > 0 Then
						s &= String.Format(" (Доход от продажи: {0} шт/час по {1} кр = {2} кр/час){3}", _
						Format((MakePerMinute - UsePerMinute) * 60, "#,##0.#0"), _
						Format(Price, "#,##0"), Format(ProfitValue, "#,##0"), ControlChars.NewLine)
					Else
						s &= " (Полностью потребляется внутри комплекса)" & ControlChars.NewLine
					End If
				Else
					s &= String.Format(" (Расходы на закуп: {0} шт/час по {1} кр = {2} кр/час){3}", _
					Format((UsePerMinute - MakeFactPerMinute) * 60, "#,##0.#0"), _
					Format(Price, "#,##0"), Format(((UsePerMinute - MakeFactPerMinute) * Price) * 60, "#,##0"), ControlChars.NewLine)
				End If
			Case WareType.Resource
				s &= String.Format(" (Расходы на закуп: {0} шт/час по {1} кр = {2} кр/час){3}", _
				Format(UsePerMinute * 60, "#,##0.#0"), _
				Format(Price, "#,##0"), Format((UsePerMinute * Price) * 60, "#,##0"), ControlChars.NewLine)
		End Select
		If Not _Type = WareType.Resource Then
			For Each F In _fabs.Values
				' Factory lines are indented three times deeper than the ware's name.
				s &= String.Format("{0}{0}{0}{1}x{2} - {3}{4}", Space(2), F.Count, F.Name, F.Rase, ControlChars.NewLine)
			Next
		End If
		Return s
	End Function

	Public Sub New(ByVal id As Integer, ByVal count As Integer, ByVal house As Integer)
		MyBase.new(id)
		_Count = count
		_WareHouse = house
		' AvgPrice from the base type seeds both the market price and the base price.
		_Price = AvgPrice
		_BasePrice = Price
	End Sub

	Public Enum WareType As Byte
		None = 0
		Product = 1
		SubProduct = 2
		Resource = 3
	End Enum
End Class
