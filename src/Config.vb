''' <summary>
''' Program settings kept by LoadConfig and SaveConfig in ComplexPlanner.cfg beside the exe.
''' </summary>
<Serializable()> _
Public Class Config

    ''' <summary>
    ''' The values are column offsets between the English and Russian names in the tables.
    ''' </summary>
    Public Enum lng As Byte
        Eng = 0
        Rus = 1
    End Enum

    Public Language As lng = lng.Rus

    ' Position and size of frmBrowse, by default its designed size.
    Public bX As Integer = 100
    Public bY As Integer = 100
    Public bW As Integer = 410
    Public bH As Integer = 450

    Public ReadOnly Property BasePriceWithMake() As Boolean
        Get
            Return My.Settings.BasePrice
        End Get
    End Property
End Class
