' Stores amateur-radio user, repeater and map-marker records in a local SQLite database through
' one shared connection, and offers small helpers for queries, CSV export and HTML link wrapping.
' Every query helper opens the connection on first use from the database path it is given, then
' reuses that connection until CloseConnection. Tables are built by CreateDatabase and then
' CreateTables, and filled by ParseUsers, ParseRepeaters and ParseMap. Each parse routine reads a
' JSON file and inserts one parameterized row per array element through ExecuteNonQuery. Most
' failures show up as message boxes rather than as exceptions to the caller.
Imports System.Data.SQLite
Imports System.Text.RegularExpressions

Module SQLite

    ''' <summary>
    ''' Ends in a backslash, so a file name appended directly forms a path inside this folder.
    ''' </summary>
    Public Const DataFolder As String = "c:\DMR_DATA\"

    ''' <summary>
    ''' The parse routines read their files from disk, and each expects a top-level array:
    ''' ParseUsers under users, ParseRepeaters under rptrs and ParseMap under markers.
    ''' </summary>
    Public Const URL_USR As String = "https://www.radioid.net/static/users.json"
    Public Const URL_RPT As String = "https://www.radioid.net/static/rptrs.json"
    Public Const URL_MAP As String = "https://www.radioid.net/static/map.json"

    ''' <summary>
    ''' Same column order as the Insert statement in ParseRepeaters.
    ''' </summary>
    Private Const RepeaterColumns As String = "Locator,Callsign,City,State,Country,Frequency,Offset,Color_Code,Time_Slot,Trustee,Assigned,IPSC_Network,Map,Map_Info"
    ''' <summary>
    ''' CreateTable makes the first name in each list an INTEGER PRIMARY KEY and the rest TEXT. In
    ''' SQLite that column is the rowid, so each Radio_ID or Locator must be a distinct integer, or
    ''' text that converts to one. A row that breaks this fails alone: ExecuteNonQuery reports it
    ''' and the parse loop moves on.
    ''' </summary>
    Private Const UserColumns As String = "Radio_ID,Callsign,Surname,Name,City,State,Country,Remarks"
    ''' <summary>
    ''' Order must match the Insert column list and value list in ParseMap.
    ''' </summary>
    Private Const MAPCOLUMNS As String = "Locator,Callsign,Frequency,Offset,Country,State,City,Latitude,Longitude,IPSC_Network,Time_Slots,Color_Code,Trustee,Assigned,Map,Map_Info"

    Public MyDocumentsFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
    ''' <summary>
    ''' CreateTable and the parse routines pass this path, but it only takes effect when no
    ''' connection is open yet.
    ''' </summary>
    Public DataBaseName As String = "c:\DMR_DATA\DMR.db"

    Public GETUSERS As String = "select * from Users"
    Public GETREPEATERS As String = "select * from Repeaters"

    Public GETCOUNTRY_RPT As String = "select distinct Country from Repeaters order by Country"
    Public GETCOUNTRY_USR As String = "select distinct Country from Users order by Country"
    ''' <summary>
    ''' %COUNTRY% and, in the city queries, %STATE% are literal text. The queries match only after a
    ''' caller substitutes a value, which then sits inside the single quotes, as in where Country =
    ''' 'Canada'.
    ''' </summary>
    Public GETSTATE_RPT As String = "select distinct State from Repeaters where Country = '%COUNTRY%' order by State"
    Public GETSTATE_USR As String = "select distinct State from Users where Country = '%COUNTRY%' order by State"
    Public GETCITY_RPT As String = "select distinct City from Repeaters where Country = '%COUNTRY%' and State = '%STATE%' order by City"
    Public GETCITY_USR As String = "select distinct City from Users where Country = '%COUNTRY%' and State = '%STATE%' order by City"

    ''' <summary>
    ''' One connection is shared by every helper, and isOpen records whether it has been opened so
    ''' that each helper can open it lazily.
    ''' </summary>
    Private cnn As SQLiteConnection
    Private isOpen As Boolean = False

    ''' <summary>
    ''' The helpers call this only while isOpen is False, so the first database path they receive is
    ''' the one used until CloseConnection.
    ''' </summary>
    Public Sub OpenConnection(ByVal db As String)
        cnn = New SQLiteConnection("Data Source=" & db)
        cnn.Open()
        isOpen = True
    End Sub
    ''' <summary>
    ''' Makes an empty database file with no tables; CreateTables must run afterwards.
    ''' </summary>
    Public Sub CreateDatabase(ByVal filename As String)
        SQLiteConnection.CreateFile(filename)
    End Sub

    ''' <summary>
    ''' Does nothing unless a connection is open. Afterwards, the next helper call reopens using its
    ''' own database argument.
    ''' </summary>
    Public Sub CloseConnection()
        If isOpen Then
            cnn.Close()
            isOpen = False
        End If
    End Sub

    ''' <summary>
    ''' The returned adapter is bound to the shared connection; the database argument matters only
    ''' if nothing is open yet.
    ''' </summary>
    Public Function GetDataAdapter(ByVal sql As String, ByVal database As String) As SQLiteDataAdapter
        If Not isOpen Then
            OpenConnection(database)
        End If
        Return New SQLiteDataAdapter(sql, cnn)
    End Function

    ''' <summary>
    ''' Loads the whole result into memory and names the table logname. On any failure the error and
    ''' the SQL text appear in a message box, and the caller still gets a DataTable instead of an
    ''' exception, so check Rows.Count.
    ''' </summary>
    Public Function GetDataTable(ByVal sql As String, ByVal database As String, ByVal logname As String) As DataTable
        Dim dt As New DataTable
        Try
            If Not isOpen Then
                OpenConnection(database)
            End If
            Dim cmd As SQLiteCommand
            cmd = New SQLiteCommand(cnn)
            cmd.CommandText = sql
            Dim reader As SQLiteDataReader = cmd.ExecuteReader()
            dt.Load(reader)
            dt.TableName = logname
            reader.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & sql, "Exception", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Returns the number of rows affected. A failure is shown and returns 0, so 0 can mean either
    ''' that no rows changed or that an error occurred.
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal sql As String, ByVal database As String) As Integer
        If Not isOpen Then
            OpenConnection(database)
        End If
        Dim ret As Integer
        Try
            Dim mycommand As New SQLiteCommand(cnn)
            mycommand.CommandText = sql
            ret = mycommand.ExecuteNonQuery
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & sql, "Exception", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ret = 0
        End Try
        Return ret

    End Function

    ' Runs a command whose values are passed as parameters @p0, @p1, ... in order.
    Public Function ExecuteNonQuery(ByVal sql As String, ByVal database As String, ByVal ParamArray values() As Object) As Integer
        If Not isOpen Then
            OpenConnection(database)
        End If
        Dim ret As Integer
        Try
            Dim mycommand As New SQLiteCommand(cnn)
            mycommand.CommandText = sql
            ' Names follow argument position: three values bind @p0, @p1 and @p2.
            For i As Integer = 0 To values.Length - 1
                mycommand.Parameters.AddWithValue("@p" & i, values(i))
            Next
            ret = mycommand.ExecuteNonQuery
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & sql, "Exception", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ret = 0
        End Try
        Return ret

    End Function

    ''' <summary>
    ''' A NULL result, or no row at all, comes back as an empty string. Exceptions are not caught
    ''' here, unlike in the other helpers.
    ''' </summary>
    Public Function ExecuteScalar(ByVal sql As String, ByVal database As String) As String
        If Not isOpen Then
            OpenConnection(database)
        End If
        Dim result As Object
        Dim mycommand As New SQLiteCommand(cnn)
        mycommand.CommandText = sql
        result = mycommand.ExecuteScalar
        If result IsNot Nothing AndAlso Not IsDBNull(result) Then
            Return result.ToString
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Deletes every row only after the user answers Yes; the table itself is kept.
    ''' </summary>
    Public Sub ClearTable(ByVal LogName As String, ByVal database As String)
        If MessageBox.Show("This action will delete all records in the table.  Are you sure?", "Delete Records", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then
            ExecuteNonQuery("delete from " & LogName, database)
        End If

    End Sub

    ''' <summary>
    ''' Builds a select that names the column and runs it only to see whether SQLite accepts it. An
    ''' unknown column or table throws, which is reported and gives False.
    ''' </summary>
    Public Function CheckForColumn(ByVal col As String, ByVal logname As String, ByVal database As String) As Boolean
        Dim sql As String = "select " & col & " from " & logname
        If Not isOpen Then
            OpenConnection(database)
        End If

        Dim mycommand As New SQLiteCommand(cnn)
        mycommand.CommandText = sql
        Try
            mycommand.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Exception", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End Try

    End Function

    Public Function GetColumnNames(ByVal Tb As String, ByVal Database As String) As String()
        Dim arr As String() = New String() {}
        Dim dt As DataTable = GetDataTable("pragma table_info(" & Tb & ")", Database, Tb)
        ReDim arr(dt.Rows.Count - 1)
        For i As Integer = 0 To arr.Length - 1
            arr(i) = CStr(dt.Rows(i).Item("name"))
        Next
        Return arr
    End Function


    ''' <summary>
    ''' Overwrites the target file and writes one line per grid row. Values are not quoted; the
    ''' delimiter is stripped from header names and values instead, so Smith, Jr becomes Smith Jr. A
    ''' DBNull cell gives an empty field.
    ''' </summary>
    Public Sub ExportDGVToCSV(ByVal strExportFileName As String, ByVal DataGridView As DataGridView, Optional ByVal blnWriteColumnHeaderNames As Boolean = True, Optional ByVal strDelimiterType As String = ",")
        Dim LS_streamWriter As System.IO.StreamWriter, LS_strDelimiter As String
        Dim I_iPosition As Integer, I_iRecordCnt As Integer, I_iColumnCount As Integer
        Dim I_strString As String

        LS_streamWriter = System.IO.File.CreateText(strExportFileName)
        LS_strDelimiter = strDelimiterType
        ' Holds the last index rather than the count, so the delimiter is added after every column
        ' but the last: three columns give a,b,c.
        I_iColumnCount = DataGridView.Columns.Count - 1
        I_strString = ""

        If blnWriteColumnHeaderNames Then
            For I_iPosition = 0 To I_iColumnCount
                I_strString = I_strString + (Replace(DataGridView.Columns(I_iPosition).Name, LS_strDelimiter, "") & IIf(I_iPosition < I_iColumnCount, LS_strDelimiter, ""))
            Next I_iPosition

            LS_streamWriter.WriteLine(I_strString)
        End If

        ' go through each row in the datagrid
        For I_iRecordCnt = 0 To DataGridView.Rows.Count - 1
            ' the new-row placeholder holds no record
            If DataGridView.Rows(I_iRecordCnt).IsNewRow Then Continue For
            ' reset the string being built
            I_strString = ""
            ' add each column value into the string
            For I_iPosition = 0 To I_iColumnCount
                If IsDBNull(DataGridView.Rows(I_iRecordCnt).Cells(I_iPosition).Value) Then
                    I_strString = I_strString + IIf(I_iPosition < I_iColumnCount, LS_strDelimiter, "")
                Else
                    I_strString = I_strString + (Replace(CStr(DataGridView.Rows(I_iRecordCnt).Cells(I_iPosition).Value), LS_strDelimiter, "") & IIf(I_iPosition < I_iColumnCount, LS_strDelimiter, ""))
                End If
            Next I_iPosition
            ' write the string to the file
            LS_streamWriter.WriteLine(I_strString)
        Next

        ' close the stream
        LS_streamWriter.Flush()
        LS_streamWriter.Close()
        MsgBox("Done! File has been saves as: " + strExportFileName)

    End Sub

    ''' <summary>
    ''' Double quotes are removed from field names and each name is bracketed; for example,
    ''' {"A","B"} gives CREATE TABLE [T] ([A] INTEGER PRIMARY KEY,[B] TEXT);. An empty fields array
    ''' throws at fields(0).
    ''' </summary>
    Public Sub CreateTable(ByVal name As String, ByVal fields As String())
        Dim sql As String = "CREATE TABLE [" & name & "] ("
        sql &= "[" & fields(0).Replace("""", "") & "] INTEGER PRIMARY KEY"
        For i As Integer = 1 To fields.Length - 1
            sql &= ",[" & fields(i).Replace("""", "") & "] TEXT"
        Next
        sql &= ");"
        ExecuteNonQuery(sql, DataBaseName)
    End Sub

    ''' <summary>
    ''' Creates the Users, Repeaters and Map tables in DataBaseName from the column lists above.
    ''' </summary>
    Public Sub CreateTables()
        ' The tables do not refer to each other, so the order of creation does not matter.
        CreateTable("Users", UserColumns.Split(","c))
        CreateTable("Repeaters", RepeaterColumns.Split(","c))
        CreateTable("Map", MAPCOLUMNS.Split(","c))
    End Sub

    Public Sub ParseRepeaters(Filename As String)
        Dim sql As String = ""

        Try
            ' Reads the whole file into memory. A missing key makes SelectToken return Nothing,
            ' and .ToString then throws; the outer Catch ends the loop there, while rows already
            ' inserted stay because each insert commits on its own.
            Dim objects As Newtonsoft.Json.Linq.JArray = Newtonsoft.Json.Linq.JObject.Parse(System.IO.File.ReadAllText(Filename)).GetValue("rptrs")

            For Each Item As Newtonsoft.Json.Linq.JObject In objects

                sql = "Insert into Repeaters (Locator,Callsign,City,State,Country,Frequency,Offset,Color_Code,Time_Slot,Trustee,Assigned,IPSC_Network,Map,Map_Info) Values("
                ' The fourteen placeholders bind in order to the values below; ts_linked fills
                ' Time_Slot.
                sql &= "@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10,@p11,@p12,@p13);" & vbCrLf

                ExecuteNonQuery(sql, DataBaseName,
                    Item.SelectToken("locator").ToString,
                    Item.SelectToken("callsign").ToString,
                    TitleCase(Item.SelectToken("city").ToString),
                    Item.SelectToken("state").ToString,
                    TitleCase(Item.SelectToken("country").ToString),
                    Item.SelectToken("frequency").ToString,
                    Item.SelectToken("offset").ToString,
                    Item.SelectToken("color_code").ToString,
                    Item.SelectToken("ts_linked").ToString,
                    Item.SelectToken("trustee").ToString,
                    Item.SelectToken("assigned").ToString,
                    Item.SelectToken("ipsc_network").ToString,
                    Item.SelectToken("map").ToString,
                    Item.SelectToken("map_info").ToString)

            Next
        Catch ex As Exception
            ' The SQL shown holds only placeholders, not the values of the failing item.
            MessageBox.Show(ex.Message & vbCrLf & sql)
        End Try
    End Sub

    ''' <summary>
    ''' Same scheme as ParseRepeaters over the "users" array. fname fills Name.
    ''' </summary>
    Public Sub ParseUsers(Filename As String)
        Dim sql As String = ""

        Try
            ' The same rules about missing keys and per-row failures as in ParseRepeaters apply
            ' here.
            Dim objects As Newtonsoft.Json.Linq.JArray = Newtonsoft.Json.Linq.JObject.Parse(System.IO.File.ReadAllText(Filename)).GetValue("users")

            For Each Item As Newtonsoft.Json.Linq.JObject In objects

                sql = "Insert into Users (Radio_ID,Callsign,Surname,Name,City,State,Country,Remarks) Values("
                sql &= "@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7);" & vbCrLf

                ExecuteNonQuery(sql, DataBaseName,
                    Item.SelectToken("radio_id").ToString,
                    Item.SelectToken("callsign").ToString,
                    TitleCase(Item.SelectToken("surname").ToString),
                    TitleCase(Item.SelectToken("fname").ToString),
                    TitleCase(Item.SelectToken("city").ToString),
                    Item.SelectToken("state").ToString,
                    TitleCase(Item.SelectToken("country").ToString),
                    Item.SelectToken("remarks").ToString)

            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & sql)
        End Try
    End Sub

    Public Sub ParseMap(filename As String)
        Dim sql As String = ""

        Try
            ' lat and lng are stored through ToString, so Latitude and Longitude end up as text in
            ' the TEXT columns.
            Dim objects As Newtonsoft.Json.Linq.JArray = Newtonsoft.Json.Linq.JObject.Parse(System.IO.File.ReadAllText(filename)).GetValue("markers")

            For Each Item As Newtonsoft.Json.Linq.JObject In objects

                sql = "Insert into Map (Locator,Callsign,Frequency,Offset,Country,State,City,Latitude,Longitude,IPSC_Network,Time_Slots,Color_Code,Trustee,Assigned,Map,Map_Info) Values("
                sql &= "@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9,@p10,@p11,@p12,@p13,@p14,@p15);" & vbCrLf

                ExecuteNonQuery(sql, DataBaseName,
                    Item.SelectToken("locator").ToString,
                    Item.SelectToken("callsign").ToString,
                    Item.SelectToken("frequency").ToString,
                    Item.SelectToken("offset").ToString,
                    TitleCase(Item.SelectToken("country").ToString),
                    Item.SelectToken("state").ToString,
                    TitleCase(Item.SelectToken("city").ToString),
                    Item.SelectToken("lat").ToString,
                    Item.SelectToken("lng").ToString,
                    Item.SelectToken("ipsc_network").ToString,
                    Item.SelectToken("ts_linked").ToString,
                    Item.SelectToken("color_code").ToString,
                    Item.SelectToken("trustee").ToString,
                    Item.SelectToken("assigned").ToString,
                    Item.SelectToken("map").ToString,
                    Item.SelectToken("map_info").ToString)

            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & sql)
        End Try
    End Sub

    ''' <summary>
    ''' ProperCase capitalises the first letter of each word and lowercases the rest: NEW YORK
    ''' becomes New York, and McDONALD becomes Mcdonald.
    ''' </summary>
    Public Function TitleCase(ByVal str As String) As String
        Return StrConv(str, VbStrConv.ProperCase)
    End Function


    Public Function WithActiveLinks(ByVal s As String) As String

        Dim EmailCheck As Regex = New Regex("\b(?<mail>[a-zA-Z_0-9.-]+\@[a-zA-Z_0-9.-]+\.\w+)\b", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
        s = EmailCheck.Replace(s, "<a href=""mailto:${mail}"">${mail}</a>")

        Dim link As New Regex("http://([\w+?\.\w+])+([a-zA-Z0-9\~\!\@\#\$\%\^\&amp;\*\(\)_\-\=\+\\\/\?\.\:\;\'\,]*)?", RegexOptions.IgnoreCase)

        ' Matches are collected before any replacement, so their indexes refer to the string as it
        ' was at this point.
        Dim matches As MatchCollection = link.Matches(s)

        ' Last match first, so each is wrapped once, in place, and the earlier indexes still hold.
        For i As Integer = matches.Count - 1 To 0 Step -1
            s = s.Remove(matches(i).Index, matches(i).Length).Insert(matches(i).Index, "<a href='" & matches(i).Value & "' target=""_blank"">" & matches(i).Value & "</a>")
        Next

        Return s

    End Function

End Module
