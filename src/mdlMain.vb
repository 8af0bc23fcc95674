''' <summary>
''' Holds the program's shared state and the routines that load and save it. InitDB builds three
''' tables in the DB DataSet (factories, wares and ranks) and fills them from CSV text embedded in
''' the assembly. It then merges an optional ExtFabs.csv from the program folder, checking each of
''' that file's rows field by field. Planning data lives in Complexes, which SaveData and LoadData
''' write and read with BinaryFormatter; reads go through DataBinder, and each save or successful
''' load clears Changed. Settings travel through ComplexPlanner.cfg beside the executable via
''' LoadConfig and SaveConfig, and CFG must be loaded before GetRaseString or GetNotorietyString,
''' which use CFG.Language to choose English or Russian text.
''' </summary>
Module mdlMain
    ''' <summary>
    ''' InitDB adds the Factory, Ware and Ranks tables to this DataSet, and the rest of the module
    ''' looks them up by those names.
    ''' </summary>
    Public DB As New DataSet("MainDB")

    Public Complexes As ComplexesCollection

    Public CurComplexAction As Complex.sPRAction
    Public CFG As Config
    ''' <summary>
    ''' SaveData and a successful LoadData both set this back to False.
    ''' </summary>
    Public Changed As Boolean = False
    Public cFileName As String = ""
    Public CurComplex As TreeNode

    ''' <summary>
    ''' Indexed by race ID minus one, so valid race IDs run from 1 to 6; RuRase must keep the same
    ''' order so one index serves both languages.
    ''' </summary>
    Public Rase() As String = {"Argon", "Boron", "Paranid", "Split", "Teladi", "Goner"}
    Public RuRase() As String = {"Аргон", "Борон", "Паранид", "Сплит", "Телади", "Гонер"}

    Public MainForm As Form

    ''' <summary>
    ''' Joined directly to file names below, e.g. AppPath &amp; "ExtFabs.csv".
    ''' </summary>
    Public AppPath As String = System.AppDomain.CurrentDomain.BaseDirectory

    Public _KitPrice As Integer = 259696

    Public AppID As Int32 = Environment.TickCount

    ''' <summary>
    ''' Reads CFG from ComplexPlanner.cfg in the program folder; if Deserialize throws, for example
    ''' on an empty file, a default Config takes its place.
    ''' </summary>
    Public Sub LoadConfig()
        Dim fs As New IO.FileStream(String.Format("{0}{1}.cfg", AppPath, "ComplexPlanner"), IO.FileMode.OpenOrCreate, IO.FileAccess.Read, IO.FileShare.None)
        Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Try
            CFG = bf.Deserialize(fs)
        Catch ex As Exception
            CFG = New Config
        End Try
        fs.Close()
    End Sub

    ''' <summary>
    ''' Writes CFG in the binary form LoadConfig reads back; FileShare.None keeps other handles off
    ''' the file while it is written.
    ''' </summary>
    Public Sub SaveConfig()
        Dim fs As New IO.FileStream(String.Format("{0}{1}.cfg", AppPath, "ComplexPlanner"), IO.FileMode.OpenOrCreate, IO.FileAccess.Write, IO.FileShare.None)
        Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
        bf.Serialize(fs, CFG)
        fs.Close()
        bf = Nothing
    End Sub

    ''' <summary>
    ''' Serializes the whole Complexes collection to filename, then marks the data as saved by
    ''' clearing Changed.
    ''' </summary>
    Public Sub SaveData(ByVal filename As String)
        Dim fs As New IO.FileStream(filename, IO.FileMode.OpenOrCreate, IO.FileAccess.Write, IO.FileShare.ReadWrite)
        Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
        bf.Serialize(fs, Complexes)
        fs.Close()
        bf = Nothing
        Changed = False

    End Sub

    ''' <summary>
    ''' Returns True once Complexes holds the file's contents and Initialize has run on it. On any
    ''' deserialization error, including a type DataBinder refuses, it warns the user and returns
    ''' False, leaving Complexes and Changed untouched.
    ''' </summary>
    Public Function LoadData(ByVal filename As String) As Boolean
        Dim fs As New IO.FileStream(filename, IO.FileMode.OpenOrCreate, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        bf.Binder = New DataBinder
        Try
            Complexes = bf.Deserialize(fs)
        Catch ex As Exception
            fs.Close()
            MsgBox("Неудалось открыть! Возможно файл повреждён...", MsgBoxStyle.Exclamation)
            Return False
        End Try

        ' Initialize runs on the freshly deserialized collection before Changed is reset.
        Complexes.Initialize()
        Changed = False

        fs.Close()

        Return True
    End Function
    ''' <summary>
    ''' Reads a single Complex through the same DataBinder. It returns Nothing if Deserialize throws
    ''' or the stored object is not a Complex, because the DirectCast error is caught by the same
    ''' Catch.
    ''' </summary>
    Public Function LoadTemplate(ByVal filename As String) As Complex
        Dim nTemp As Complex
        Dim fs As New IO.FileStream(filename, IO.FileMode.OpenOrCreate, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        bf.Binder = New DataBinder
        Try
            nTemp = DirectCast(bf.Deserialize(fs), Complex)
        Catch ex As Exception
            fs.Close()
            Return Nothing
        End Try
        fs.Close()

        Return nTemp

    End Function

    ''' <summary>
    ''' Writes the text from Complexes.ToString2 to filename, then opens the file with the program
    ''' associated with its extension through Process.Start.
    ''' </summary>
    Public Sub ExportData(ByVal filename As String)
        Dim tmp As String = Complexes.ToString2
        ' Binary-mode FileOpen does not truncate an existing file, so the old file is deleted
        ' first; otherwise a shorter export would keep stale bytes from the previous file at its
        ' end.
        If Dir(filename, FileAttribute.Normal) <> "" Then Kill(filename)
        Dim FNum As Integer = FreeFile()
        FileOpen(FNum, filename, OpenMode.Binary)
        FilePut(FNum, tmp)
        FileClose(FNum)
        Process.Start(filename)
    End Sub

    Public Sub RefreshDB()
        InitDB()
    End Sub
    ''' <summary>
    ''' Column order must stay as written, because the CSV readers fill rows by position; for
    ''' example, nRow(7) is Cicle and nRow(17) is Mul.
    ''' </summary>
    Public Sub InitDB()
        Dim p As DataColumn
        DB.BeginInit()
        With DB.Tables.Add("Factory")
            With .Columns
                p = .Add("ID", GetType(System.Int32))
                .Add("Name", GetType(System.String))
                .Add("RuName", GetType(System.String))
                .Add("Rase", GetType(System.Byte))
                .Add("Size", GetType(System.Int32))
                .Add("Price", GetType(System.Int32))
                .Add("Notoriety", GetType(System.Byte))
                .Add("Cicle", GetType(System.Int32))
                .Add("Product", GetType(System.Int32))
                .Add("ProdCount", GetType(System.Int32))
                .Add("WareHouse", GetType(System.Int32))
                ' Three parallel Int32 arrays: element k of each holds the k-th resource's ID,
                ' count and ResWareHouses value.
                .Add("Resources", GetType(System.Int32()))
                .Add("ResCounts", GetType(System.Int32()))
                .Add("ResWareHouses", GetType(System.Int32()))
                .Add("ShipYards", GetType(System.String))
                .Add("RuShipYards", GetType(System.String))
                .Add("Description", GetType(System.String))
                .Add("Mul", GetType(System.Int32))
            End With
            ' ID is the primary key, so adding a row with an existing ID throws; ReadExtFactoryCSV
            ' checks for duplicates before it adds a row.
            .PrimaryKey = New DataColumn() {p}
        End With
        With DB.Tables.Add("Ware")
            With .Columns
                p = .Add("ID", GetType(System.Int32))
                .Add("Name", GetType(System.String))
                .Add("RuName", GetType(System.String))
                .Add("MinPrice", GetType(System.Int32))
                .Add("AvgPrice", GetType(System.Int32))
                .Add("MaxPrice", GetType(System.Int32))
                .Add("CargoVolume", GetType(System.Int32))
                .Add("CargoType", GetType(System.String))
                .Add("Description", GetType(System.String))
            End With
            .PrimaryKey = New DataColumn() {p}
        End With
        With DB.Tables.Add("Ranks")
            With .Columns
                p = .Add("ID", GetType(System.Int32))
                .Add("ID2", GetType(System.Int32))
                .Add("Argon", GetType(System.String))
                .Add("RuArgon", GetType(System.String))
                .Add("Boron", GetType(System.String))
                .Add("RuBoron", GetType(System.String))
                .Add("Paranid", GetType(System.String))
                .Add("RuParanid", GetType(System.String))
                .Add("Split", GetType(System.String))
                .Add("RuSplit", GetType(System.String))
                .Add("Teladi", GetType(System.String))
                .Add("RuTeladi", GetType(System.String))
                .Add("Goner", GetType(System.String))
                .Add("RuGoner", GetType(System.String))
            End With
            .PrimaryKey = New DataColumn() {p}
        End With
        ' The embedded data loads first, so the duplicate check for ExtFabs.csv also sees the
        ' built-in factory IDs.
        ReadFactoryCSV("")
        ReadWareCSV("")
        ReadRanksCSV("")
        ' ExtFabs.csv is optional; without it, only the embedded factories exist.
        If Dir(AppPath & "ExtFabs.csv") <> "" Then
            ReadExtFactoryCSV(AppPath & "ExtFabs.csv")
        End If
        DB.EndInit()
    End Sub

    ''' <summary>
    ''' Parses the embedded fabs.csv without validation, so a malformed number makes CInt throw.
    ''' Each line has 13 comma-separated fields, and fields 7, 8 and 9 are compound, as decoded
    ''' below.
    ''' </summary>
    Public Sub ReadFactoryCSV(ByVal FileName As String)
        Dim arr() As String = Split(GetResourceString("fabs.csv"), vbCrLf)
        Dim i, j, j2 As Integer
        Dim arr2(), arr3() As String
        Dim arrid(), arrct(), arrsk() As Integer
        Dim nRow As DataRow
        DB.Tables("Factory").BeginLoadData()
        j = 0
        For i = 0 To arr.Length - 1
            If arr(i) = "" Then Continue For
            arr2 = Split(arr(i), ",")
            nRow = DB.Tables("Factory").NewRow
            nRow(0) = CInt(arr2(0))
            nRow(1) = arr2(1)
            nRow(2) = arr2(2)
            nRow(3) = CByte(arr2(3))
            nRow(4) = CInt(arr2(4))
            nRow(5) = CInt(arr2(5))
            nRow(6) = CByte(arr2(6))
            arr3 = Split(arr2(7), ":")
            ' Converts h:m:s to total seconds; for example, 1:30:15 gives (1*60+30)*60+15 = 5415.
            nRow(7) = (CInt(arr3(0)) * 60 + CInt(arr3(1))) * 60 + CInt(arr3(2))
            ' Field 8 packs Product;ProdCount;WareHouse, e.g. 12;50;300.
            arr3 = Split(arr2(8), ";")
            nRow(8) = CInt(arr3(0))
            nRow(9) = CInt(arr3(1))
            nRow(10) = CInt(arr3(2))
            ' Field 9 lists resources separated by '-', each as id;count;warehouse; for example,
            ' 5;10;200-7;4;100 gives IDs {5,7}, counts {10,4} and warehouse values {200,100}.
            arr3 = Split(arr2(9), "-")
            ReDim arrid(arr3.Length - 1)
            ReDim arrct(arr3.Length - 1)
            ReDim arrsk(arr3.Length - 1)
            For j2 = 0 To arr3.Length - 1
                Dim arr4() As String = Split(arr3(j2), ";")
                arrid(j2) = CInt(arr4(0))
                arrct(j2) = CInt(arr4(1))
                arrsk(j2) = CInt(arr4(2))
            Next
            nRow(11) = arrid
            nRow(12) = arrct
            nRow(13) = arrsk
            nRow(14) = arr2(10)
            nRow(15) = arr2(11)
            ' Description is not in the file and stays empty; fields 10, 11 and 12 fill the
            ' shipyard names and Mul.
            nRow(16) = ""
            nRow(17) = CInt(arr2(12))
            j = j + 1
            DB.Tables("Factory").Rows.Add(nRow)
        Next
        DB.Tables("Factory").EndLoadData()
        ' AcceptChanges marks the loaded rows as unchanged, so they do not count as pending edits.
        DB.Tables("Factory").AcceptChanges()

    End Sub

    ''' <summary>
    ''' Merges user-supplied factories in the same 13-field layout, validating each field. A bad
    ''' field shows a warning that names the ID and skips only that line, and the remaining lines
    ''' still load.
    ''' </summary>
    Public Sub ReadExtFactoryCSV(ByVal FileName As String)
        Dim _id As Integer
        Dim fnum = FreeFile()
        FileOpen(fnum, FileName, OpenMode.Binary, OpenAccess.Read)
        ' The whole file is read into one string sized by LOF and then split into lines.
        Dim s As String = Space(LOF(fnum))
        FileGet(fnum, s)
        FileClose(fnum)
        Dim arr() As String = Split(s, vbCrLf)
        Dim i, j, j2 As Integer
        Dim arr2(), arr3() As String
        Dim nRow As DataRow
        DB.Tables("Factory").BeginLoadData()
        j = 0
        For i = 0 To arr.Length - 1
            arr(i) = arr(i).Trim(Chr(34))
            If arr(i) = "" Then Continue For
            ' Lines starting with # are comments; lines shorter than 13 characters are skipped
            ' without any warning.
            If arr(i).StartsWith("#") Then Continue For
            If arr(i).Length >= 13 Then
                arr2 = Split(arr(i), ",")
                nRow = DB.Tables("Factory").NewRow
                Try
                    _id = CInt(arr2(0))
                    ' Only IDs from 2001 to 9999 are accepted; a non-numeric ID falls into the
                    ' same Catch.
                    If _id < 2001 Or _id > 9999 Then Throw New InvalidExpressionException
                Catch
                    MsgBox("Идентификатор вне допустимого диапазона (" & _id & "), запись пропущена", MsgBoxStyle.Exclamation, "Ошибка в данных")
                    Continue For
                End Try
                nRow(0) = _id
                If arr2(1) = "" Then
                    MsgBox("Не указано английское название (" & _id & "), запись пропущена", MsgBoxStyle.Exclamation, "Ошибка в данных")
                    Continue For
                End If
                nRow(1) = arr2(1)
                If arr2(2) = "" Then
                    MsgBox("Не указано русское название (" & _id & "), запись пропущена", MsgBoxStyle.Exclamation, "Ошибка в данных")
                    Continue For
                End If
                nRow(2) = arr2(2)
                Try
                    Dim _rase As Byte = CByte(arr2(3))
                    ' The race must be 1 to 6, matching the indexes of the Rase arrays.
                    If _rase < 1 Or _rase > 6 Then Throw New InvalidExpressionException
                    nRow(3) = _rase
                Catch
                    MsgBox("Неправильно указана раса (" & _id & "), запись пропущена", MsgBoxStyle.Exclamation, "Ошибка в данных")
                    Continue For
                End Try
                Try
                    nRow(4) = CInt(arr2(4))
                Catch
                    MsgBox("Неправильно указан объём (" & _id & "), запись пропущена", MsgBoxStyle.Exclamation, "Ошибка в данных")
                    Continue For
                End Try
                Try
                    nRow(5) = CInt(arr2(5))
                Catch
                    MsgBox("Неправильно указана цена (" & _id & "), запись пропущена", MsgBoxStyle.Exclamation, "Ошибка в данных")
                    Continue For
                End Try
                Try
                    Dim _t As Byte = CByte(arr2(6))
                    If _t < -5 Or _t > 10 Then Throw New InvalidExpressionException
                    nRow(6) = _t
                Catch
                    MsgBox("Неправильно указан рейтинг (" & _id & "), запись пропущена", MsgBoxStyle.Exclamation, "Ошибка в данных")
                    Continue For
                End Try
                ' An empty cycle field means the factory produces nothing. The Else branch then
                ' stores a zero cycle, product and Mul with empty resource arrays, and fields 8, 9
                ' and 12 are never read.
                If arr2(7) <> "" Then
                    Try
                        arr3 = Split(arr2(7), ":")
                        nRow(7) = (CInt(arr3(0)) * 60 + CInt(arr3(1))) * 60 + CInt(arr3(2))
                    Catch ex As Exception
                        MsgBox("Неправильно указано время цикла (" & _id & "), запись пропущена", MsgBoxStyle.Exclamation, "Ошибка в данных")
                        Continue For
                    End Try
                    Try
                        arr3 = Split(arr2(8), ";")
                        nRow(8) = CInt(arr3(0))
                        nRow(9) = CInt(arr3(1))
                        nRow(10) = CInt(arr3(2))
                    Catch
                        MsgBox("Неправильно указаны данные производства товара (" & _id & "), запись пропущена", MsgBoxStyle.Exclamation, "Ошибка в данных")
                        Continue For
                    End Try
                    Try
                        arr3 = Split(arr2(9), "-")
                        Dim arrid(arr3.Length - 1) As Integer
                        Dim arrct(arr3.Length - 1) As Integer
                        Dim arrsk(arr3.Length - 1) As Integer

                        For j2 = 0 To arr3.Length - 1
                            Dim arr4() As String = Split(arr3(j2), ";")
                            arrid(j2) = CInt(arr4(0))
                            arrct(j2) = CInt(arr4(1))
                            arrsk(j2) = CInt(arr4(2))

                        Next
                        nRow(11) = arrid
                        nRow(12) = arrct
                        nRow(13) = arrsk
                    Catch
                        MsgBox("Неправильно указаны данные потребления ресурсов (" & _id & "), запись пропущена", MsgBoxStyle.Exclamation, "Ошибка в данных")
                        Continue For
                    End Try
                    Try
                        Dim _ml As Integer = CInt(arr2(12))
                        Select Case _ml
                            ' Mul must equal one of the S, M, L or XL values of
                            ' tFactory.eFactoryType.
                            Case tFactory.eFactoryType.S, tFactory.eFactoryType.M, tFactory.eFactoryType.L, tFactory.eFactoryType.XL
                                nRow(17) = _ml
                            Case Else
                                Throw New InvalidExpressionException
                        End Select
                    Catch ex As Exception
                        MsgBox("Неправильно указан множитель (" & _id & "), запись пропущена", MsgBoxStyle.Exclamation, "Ошибка в данных")
                        Continue For
                    End Try

                Else
                    nRow(7) = 0
                    nRow(8) = 0
                    nRow(9) = 0
                    nRow(10) = 0
                    nRow(11) = New Integer() {}
                    nRow(12) = New Integer() {}
                    nRow(13) = New Integer() {}
                    nRow(17) = 0
                End If
                If arr2(10) = "" Then
                    MsgBox("Не указаны английские верфи (" & _id & "), запись пропущена", MsgBoxStyle.Exclamation, "Ошибка в данных")
                    Continue For
                End If
                nRow(14) = arr2(10)
                If arr2(11) = "" Then
                    MsgBox("Не указаны руские верфи (" & _id & "), запись пропущена", MsgBoxStyle.Exclamation, "Ошибка в данных")
                    Continue For
                End If
                nRow(15) = arr2(11)
                nRow(16) = ""
                j = j + 1
                ' The ID is checked against every row already in the table, built-in or added
                ' earlier from this file; a duplicate is reported and dropped.
                If DB.Tables("Factory").Select("ID=" & _id).Length = 0 Then
                    DB.Tables("Factory").Rows.Add(nRow)
                Else
                    MsgBox("Повторяющийся идентификатор (" & _id & "), запись пропущена", MsgBoxStyle.Exclamation, "Ошибка в данных")
                End If
            End If

        Next
        DB.Tables("Factory").EndLoadData()
        DB.Tables("Factory").AcceptChanges()
    End Sub

    ''' <summary>
    ''' Loads the embedded res.csv: ID, Name and RuName, then MinPrice;AvgPrice;MaxPrice packed in
    ''' field 3, followed by CargoVolume and CargoType; Description stays empty.
    ''' </summary>
    Public Sub ReadWareCSV(ByVal FileName As String)
        Dim arr() As String = Split(GetResourceString("res.csv"), vbCrLf)
        Dim i, j As Integer
        Dim arr2(), arr3() As String
        Dim nRow As DataRow
        DB.Tables("Ware").BeginLoadData()
        j = 0
        For i = 0 To arr.Length - 1
            If arr(i) = "" Then Continue For
            arr2 = Split(arr(i), ",")
            nRow = DB.Tables("Ware").NewRow
            nRow(0) = CInt(arr2(0))
            nRow(1) = arr2(1)
            nRow(2) = arr2(2)
            arr3 = Split(arr2(3), ";")
            nRow(3) = CInt(arr3(0))
            nRow(4) = CInt(arr3(1))
            nRow(5) = CInt(arr3(2))
            nRow(6) = CInt(arr2(4))
            nRow(7) = arr2(5)
            nRow(8) = ""
            j = j + 1
            DB.Tables("Ware").Rows.Add(nRow)
        Next
        DB.Tables("Ware").EndLoadData()
        DB.Tables("Ware").AcceptChanges()

    End Sub

    ''' <summary>
    ''' Loads the embedded Ranks.csv: two integer IDs, then text copied by position into columns 2
    ''' onward, so the file's field order must match the table's English/Russian race-name pairs.
    ''' </summary>
    Public Sub ReadRanksCSV(ByVal FileName As String)
        Dim arr() As String = Split(GetResourceString("Ranks.csv"), vbCrLf)
        Dim i, j As Integer
        Dim arr2() As String
        Dim nRow As DataRow
        DB.Tables("Ranks").BeginLoadData()
        j = 0
        For i = 0 To arr.Length - 1
            If arr(i) = "" Then Continue For
            arr2 = Split(arr(i), ",")
            nRow = DB.Tables("Ranks").NewRow
            nRow(0) = CInt(arr2(0))
            nRow(1) = CInt(arr2(1))
            For i2 As Integer = 2 To arr2.Length - 1
                nRow(i2) = arr2(i2)
            Next
            j = j + 1
            DB.Tables("Ranks").Rows.Add(nRow)
        Next
        DB.Tables("Ranks").EndLoadData()
        DB.Tables("Ranks").AcceptChanges()

    End Sub



    ''' <summary>
    ''' Reads an embedded resource whose manifest name is "ComplexPlanner." plus name, decoding it
    ''' with code page 1251 (Windows Cyrillic).
    ''' </summary>
    Public Function GetResourceString(ByVal name As String) As String
        Dim a As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly
        Dim s As IO.Stream = a.GetManifestResourceStream("ComplexPlanner." & name)
        Dim inStreamReader As New IO.StreamReader(s, System.Text.Encoding.GetEncoding(1251))
        GetResourceString = inStreamReader.ReadToEnd()
        inStreamReader.Close()
    End Function

    ''' <summary>
    ''' Race IDs are 1-based; for example, id 3 returns Paranid when the language is English.
    ''' </summary>
    Public Function GetRaseString(ByVal id As Byte) As String
        Return If(CFG.Language = Config.lng.Eng, Rase(id - 1), RuRase(id - 1))
    End Function
    ''' <summary>
    ''' Finds the Ranks row whose ID equals Value and picks a name column for the race. 2 +
    ''' (raseID-1)*2 points at the English column, and the numeric value of CFG.Language is added as
    ''' an offset; raseID 3 gives column 6, Paranid. If that row's text is R, a Value of 4 formats
    ''' as R (+4), while 0 shows no sign. If no row matches, the (0) index throws.
    ''' </summary>
    Public Function GetNotorietyString(ByVal Value As Byte, ByVal raseID As Byte) As String
        With DB.Tables("Ranks").Select("ID=" + CStr(Value))(0)
            Return String.Format("{0} ({1}{2})", _
            .Item(2 + (raseID - 1) * 2 + CFG.Language), _
             IIf(Value > 0, "+", "").ToString, Value)

        End With
    End Function
End Module

''' <summary>
''' Pairs an index with the kind of item it refers to: a complex, a factory or a ware.
''' </summary>
Public Class MyTag
    Enum eType As Byte
        Complex = 0
        Factory = 1
        Ware = 2
    End Enum
    Public TagType As eType
    Public index As Integer

    Public Sub New(ByVal idx As Integer, ByVal type As eType)
        index = idx
        TagType = type
    End Sub


End Class

''' <summary>
''' Lets LoadData and LoadTemplate read only the program's own types, the lists that hold them and
''' the holders of their event handlers. Any other type in a file makes Deserialize throw.
''' </summary>
Public Class DataBinder
    Inherits Runtime.Serialization.SerializationBinder

    Private Shared Framework() As String = {"System.Collections.ArrayList", "System.DelegateSerializationHolder", _
        "System.DelegateSerializationHolder+DelegateEntry", "System.Reflection.MemberInfoSerializationHolder"}

    ''' <summary>
    ''' Matches on the simple assembly name only, so any version of the program's own assembly
    ''' binds, while mscorlib types must exactly match a name in Framework. When no type is found, a
    ''' SerializationException carrying the type name is thrown, and LoadData and LoadTemplate catch
    ''' it.
    ''' </summary>
    Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
        Dim t As Type = Nothing
        Select Case New Reflection.AssemblyName(assemblyName).Name
            Case GetType(DataBinder).Assembly.GetName.Name : t = GetType(DataBinder).Assembly.GetType(typeName)
            Case "mscorlib" : If Array.IndexOf(Framework, typeName) >= 0 Then t = GetType(Object).Assembly.GetType(typeName)
        End Select
        If t Is Nothing Then Throw New Runtime.Serialization.SerializationException(typeName)
        Return t
    End Function
End Class
