''' <summary>
''' The complexes that SaveData and LoadData keep in one file.
''' </summary>
<Serializable()> Public Class ComplexesCollection
    Inherits System.Collections.CollectionBase

    Public Default Property Item(ByVal index As Integer) As Complex
        Get
            Return Me.InnerList(index)
        End Get
        Set(ByVal Value As Complex)
            Me.InnerList(index) = Value
        End Set
    End Property

    Public Function Add(ByVal Value As Complex) As Integer
        Return Me.InnerList.Add(Value)
    End Function

    ''' <summary>
    ''' Returns the complex whose ID is id, or Nothing.
    ''' </summary>
    Public Function GetComplex(ByVal id As Integer) As Complex
        For i As Integer = 0 To Me.Count - 1
            If Me.Item(i).ID = id Then
                Return Me.Item(i)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Rebuilds every complex after loading, numbering them by position.
    ''' </summary>
    Public Sub Initialize()
        For i As Integer = 0 To Me.Count - 1
            Me.Item(i).Initialize(i)
        Next
    End Sub

    Public Function ToString2() As String
        Dim s As String = ""
        For i As Integer = 0 To Me.Count - 1
            s &= Me.Item(i).ToString2
        Next
        Return s
    End Function
End Class
