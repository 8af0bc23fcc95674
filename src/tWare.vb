' Loads one ware's fixed data from the row with its ID in table 1 of mdlMain.DB and exposes it
' read-only, taking the name from column 1 or 2 by the configured language. RefreshLng rereads
' only the name. tProductsCollection is a list of tProduct items with an ID lookup and a ToArray
' that clones each item.
Imports System
Imports System.Data
<Serializable()> Public Class tWare
    Private _ID As Integer
    Private _Name As String = ""
    Private _Description As String = ""
    Private _CargoType As String = "---"
    Private _CargoVolume As Integer
    Private _MinPrice As Integer
    Private _MaxPrice As Integer
    Private _AvgPrice As Integer

    Public Sub New(ByVal id As Integer)
        _ID = id
        ' An ID with no row leaves res empty, and res(0) throws.
        Dim res() As DataRow = mdlMain.DB.Tables(1).Select("ID=" & id)

        If mdlMain.CFG.Language = config.lng.Eng Then
            _Name = CStr(res(0)(1))
        Else
            _Name = CStr(res(0)(2))
        End If

        _MinPrice = CInt(res(0)(3))
        _AvgPrice = CInt(res(0)(4))
        _MaxPrice = CInt(res(0)(5))
        _CargoVolume = CInt(res(0)(6))
        _CargoType = CStr(res(0)(7))
        _Description = CStr(res(0)(8))

    End Sub

    Public ReadOnly Property ID() As Integer
        Get
            Return _ID
        End Get
    End Property
    Public ReadOnly Property Name() As String
        Get
            Return _Name
        End Get
    End Property
    Public ReadOnly Property Description() As String
        Get
            Return _Description
        End Get
    End Property

    Public ReadOnly Property CargoType() As String
        Get
            Return _CargoType
        End Get
    End Property

    ''' <summary>
    ''' Declared as String, so the Integer volume is converted to text on return.
    ''' </summary>
    Public ReadOnly Property CargoVolume() As String
        Get
            Return _CargoVolume
        End Get
    End Property

    Public ReadOnly Property MinPrice() As Integer
        Get
            Return _MinPrice
        End Get
    End Property

    Public ReadOnly Property MaxPrice() As Integer
        Get
            Return _MaxPrice
        End Get
    End Property

    Public ReadOnly Property AvgPrice() As Integer
        Get
            Return _AvgPrice
        End Get
    End Property

    Public Sub RefreshLng()
        Dim res() As DataRow = mdlMain.DB.Tables(1).Select("ID=" & _ID)
        If mdlMain.CFG.Language = config.lng.Eng Then
            _Name = CStr(res(0)(1))
        Else
            _Name = CStr(res(0)(2))
        End If
    End Sub
End Class

<Serializable()> Public Class tProductsCollection
    Inherits System.Collections.CollectionBase

    Public Default Property Item(ByVal index As Integer) As tProduct
        Get
            Return Me.InnerList(index)
        End Get
        Set(ByVal Value As tProduct)
            Me.InnerList(index) = Value
        End Set
    End Property

    Public Function Add(ByVal Value As tProduct) As Integer
        Return Me.InnerList.Add(Value)
    End Function

    Public Function ToArray() As tProduct()
        ' For an empty list the upper bound is -1, which gives an empty array. Each entry is the
        ' result of Clone rather than the stored item.
        Dim res(Me.Count - 1) As tProduct
        For i As Integer = 0 To Me.Count - 1
            res(i) = Me.Item(i).Clone
        Next
        Return res
    End Function

    ''' <summary>
    ''' Linear scan that returns the first index whose ID matches, or -1.
    ''' </summary>
    Public Function IndexOf(ByVal id As Integer) As Integer
        For i As Integer = 0 To Me.Count - 1
            If Me.Item(i).ID = id Then
                Return i
            End If
        Next
        Return -1
    End Function

End Class
