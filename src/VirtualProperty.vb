' Wraps an existing PropertyDescriptor so a property grid can show the same underlying property
' with its own display name, description or read-only flag, while most other members are forwarded
' to the wrapped descriptor. For the properties named PR, sPRBay, sPRSell and RES it sets
' CurrentID on the Complex component to this wrapper's id before each read or write. Several
' wrappers of one descriptor can therefore each address a different entry, and Name appends the id
' to tell them apart.
Imports System.ComponentModel

Public Class VirtualProperty
	Inherits PropertyDescriptor
	Private m_pd As PropertyDescriptor
	Private m_readonly As Boolean
	Private m_DisplayName As String = ""
	Private m_Description As String = ""
	''' <summary>
	''' Nothing gives 0 here, so wrappers from the first two constructors keep the plain name and
	''' set CurrentID to 0 on the id-switched properties.
	''' </summary>
	Private m_ID As Integer = Nothing
	''' <summary>
	''' When ReadOnly is False, IsReadOnly falls back to the wrapped descriptor's own flag.
	''' </summary>
	Public Sub New(ByVal pd As PropertyDescriptor, ByVal [ReadOnly] As Boolean)
		MyBase.New(pd)
		m_pd = pd
		m_readonly = [ReadOnly]
	End Sub
	Public Sub New(ByVal pd As PropertyDescriptor, ByVal DisplayName As String, Optional ByVal [ReadOnly] As Boolean = False)
		MyBase.New(pd)
		m_pd = pd
		m_readonly = [ReadOnly]
		m_DisplayName = DisplayName
	End Sub
	''' <summary>
	''' Leaves m_readonly False, so read-only state comes only from the wrapped descriptor; an empty
	''' DisplayName or Description falls back to the wrapped text.
	''' </summary>
	Public Sub New(ByVal pd As PropertyDescriptor, ByVal DisplayName As String, ByVal id As Integer, ByVal Description As String)
		MyBase.New(pd)
		m_pd = pd
		m_DisplayName = DisplayName
		m_Description = Description
		m_ID = id
	End Sub
	''' <summary>
	''' Always False, so the grid offers no reset, even though ResetValue still forwards to the
	''' wrapped descriptor.
	''' </summary>
	Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
		Return False
	End Function
	Public Overrides Function GetValue(ByVal component As Object) As Object
		' CurrentID is set before the wrapped GetValue so the read runs with this wrapper's id in
		' place; the CType throws InvalidCastException if the component is not a Complex.
		Select Case m_pd.Name
			Case "PR", "sPRBay", "sPRSell", "RES"
				CType(component, Complex).CurrentID = m_ID
		End Select

		Return m_pd.GetValue(component)
	End Function
	Public Overrides Sub ResetValue(ByVal component As Object)
		m_pd.ResetValue(component)
	End Sub
	Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
		' Same id switch as in GetValue, done before the write so the value is stored with this
		' wrapper's id in place.
		Select Case m_pd.Name
			Case "PR", "sPRBay", "sPRSell", "RES"
				CType(component, Complex).CurrentID = m_ID
		End Select
		m_pd.SetValue(component, value)
	End Sub
	Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
		Return m_pd.ShouldSerializeValue(component)
	End Function
	Public Overrides ReadOnly Property ComponentType() As System.Type
		Get
			Return m_pd.ComponentType
		End Get
	End Property
	Public Overrides ReadOnly Property IsReadOnly() As Boolean
		Get
			' A read-only wrapper can't be made writable, but a writable wrapper still reports a
			' read-only wrapped descriptor as read-only.
			If m_readonly Then
				Return True
			End If
			Return m_pd.IsReadOnly
		End Get
	End Property
	Public Overrides ReadOnly Property PropertyType() As System.Type
		Get
			Return m_pd.PropertyType
		End Get
	End Property
	Public Overrides Function GetEditor(ByVal editorBaseType As System.Type) As Object
		Return m_pd.GetEditor(editorBaseType)
	End Function
	Public Overrides ReadOnly Property Converter() As System.ComponentModel.TypeConverter
		Get
			Return m_pd.Converter
		End Get
	End Property
	Public Overrides ReadOnly Property Attributes() As System.ComponentModel.AttributeCollection
		Get
			Return m_pd.Attributes
		End Get
	End Property
	''' <summary>
	''' Equality and hashing are those of the wrapped descriptor, not of this wrapper's id or names.
	''' </summary>
	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		Return m_pd.Equals(obj)
	End Function
	Public Overrides ReadOnly Property Name() As String
		Get
			' A row per ware has a name of its own, since a grid may find its rows by name.
			Return m_pd.Name & If(m_ID = 0, "", CStr(m_ID))
		End Get
	End Property
	Public Overrides ReadOnly Property Description() As String
		Get
			If Not m_Description = "" Then
				Return m_Description
			End If
			Return m_pd.Description
		End Get
	End Property
	Public Overrides ReadOnly Property DisplayName() As String
		Get
			If Not m_DisplayName = "" Then
				Return m_DisplayName
			End If
			Return m_pd.DisplayName
		End Get
	End Property
	Public Overrides ReadOnly Property DesignTimeOnly() As Boolean
		Get
			Return m_pd.DesignTimeOnly
		End Get
	End Property
	Public Overrides Sub AddValueChanged(ByVal component As Object, ByVal handler As System.EventHandler)
		m_pd.AddValueChanged(component, handler)
	End Sub
	Public Overrides Sub RemoveValueChanged(ByVal component As Object, ByVal handler As System.EventHandler)
		m_pd.RemoveValueChanged(component, handler)
	End Sub
	Public Overrides ReadOnly Property IsBrowsable() As Boolean
		Get
			Return m_pd.IsBrowsable
		End Get
	End Property
	Public Overrides ReadOnly Property Category() As String
		Get
			Return m_pd.Category
		End Get
	End Property
	Public Overrides ReadOnly Property IsLocalizable() As Boolean
		Get
			Return m_pd.IsLocalizable
		End Get
	End Property
	Public Overrides ReadOnly Property SupportsChangeEvents() As Boolean
		Get
			Return m_pd.SupportsChangeEvents
		End Get
	End Property
	Public Overrides Function ToString() As String
		Return m_pd.ToString
	End Function
	Public Overrides Function GetChildProperties(ByVal instance As Object, ByVal filter() As Attribute) As System.ComponentModel.PropertyDescriptorCollection
		Return m_pd.GetChildProperties(instance, filter)
	End Function
	Public Overrides Function GetHashCode() As Integer
		Return m_pd.GetHashCode
	End Function
	Protected Overrides Function CreateAttributeCollection() As System.ComponentModel.AttributeCollection
		Return MyBase.CreateAttributeCollection()
	End Function

End Class
