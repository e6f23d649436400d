''' <summary>
''' Runs the shared database and export helpers directly on small JSON files and grids made in the
''' current directory. Each test that needs the database rebuilds the one database file through
''' NewDatabase before importing. The checks cover how values land in columns and are cased, how a
''' bad record or missing table reports one box and keeps earlier rows, how the grid is written as
''' CSV, and which text becomes links.
''' </summary>
Public Class ModuleTests

    ' One record with the keys of rptrs.json and map.json alike.
    Private Const Repeater As String = "{'locator':310001,'callsign':'W1R','city':'NORTH BOSTON','state':'MA','country':'UNITED STATES','frequency':'444.1','offset':'+5','color_code':1,'ts_linked':'TS1 TS2','trustee':'W1T','assigned':'Peer','ipsc_network':'BM','map':1,'map_info':'Info','lat':'42.3','lng':'-71.1'}"

    Private Shared Function Json(ByVal name As String, ByVal text As String) As String
        ' Single quotes in the literals become double quotes, so inline JSON needs no escaping,
        ' but no value can contain an apostrophe.
        IO.File.WriteAllText(name, text.Replace("'", """"))
        Return name
    End Function

    Private Shared Function Rows(ByVal table As String) As String()
        ' Each row is joined with "|", and a DBNull becomes an empty field.
        Return GetDataTable("select * from " & table, DataBaseName, table).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray()
    End Function

    Private Shared Sub NewDatabase()
        CloseConnection()
        CreateDatabase(DataBaseName)
        CreateTables()
    End Sub

    <Fact>
    Public Sub ImportPutsEachValueInItsColumn()
        NewDatabase()
        CreateTable("Quoted", {"""Id""", "Name"})
        Dim id As DataRow = GetDataTable("pragma table_info(Quoted)", DataBaseName, "Quoted").Rows(0)
        ' The quotes around "Id" are removed, and the column still becomes an INTEGER primary key
        ' (pk 1).
        Assert.Equal("Id|INTEGER|1", id("name") & "|" & id("type") & "|" & id("pk"))

        ParseUsers(Json("u.json", "{'users':[{'radio_id':3100001,'callsign':'K1A','surname':'SMITH','fname':'JOHN','city':'NEW YORK','state':'NY','country':'UNITED STATES','remarks':'r'}]}"))
        ParseRepeaters(Json("r.json", "{'rptrs':[" & Repeater & "]}"))
        ParseMap(Json("m.json", "{'markers':[" & Repeater & "]}"))

        ' Upper-case names and places are title-cased, as "NEW YORK" becomes "New York", while the
        ' state code "NY" keeps its case.
        Assert.Equal({"3100001|K1A|Smith|John|New York|NY|United States|r"}, Rows("Users"))
        Assert.Equal({"310001|W1R|North Boston|MA|United States|444.1|+5|1|TS1 TS2|W1T|Peer|BM|1|Info"}, Rows("Repeaters"))
        ' The Map table has its own column order, which differs from the key order of the JSON
        ' record.
        Assert.Equal({"310001|W1R|444.1|+5|United States|MA|North Boston|42.3|-71.1|BM|TS1 TS2|1|W1T|Peer|1|Info"}, Rows("Map"))
    End Sub

    <Fact>
    Public Sub ErrorsShowABoxAndKeepWhatCameBefore()
        NewDatabase()
        ' The middle record, which has only a locator, raises one box; the first record is kept
        ' and the third is not imported, which leaves one row.
        Assert.Single(Answering("OK", Sub() ParseRepeaters(Json("r.json", "{'rptrs':[" & Repeater & ",{'locator':310002}," & Repeater.Replace("310001", "310003") & "]}"))))
        Assert.Equal(1, Rows("Repeaters").Length)

        Dim dt As DataTable = Nothing
        ' A missing table gives one box and an empty DataTable rather than Nothing.
        Assert.Single(Answering("OK", Sub() dt = GetDataTable("select * from Missing", DataBaseName, "Missing")))
        Assert.Equal(0, dt.Rows.Count)

        ' A query that matches no row yields an empty string.
        Assert.Equal("", ExecuteScalar("select Callsign from Repeaters where Locator = 0", DataBaseName))
    End Sub

    <Fact>
    Public Sub ExportWritesNamesAndStripsTheDelimiter()
        ' AllowUserToAddRows is False, so no blank new-row line is exported.
        Dim grid As New DataGridView With {.AllowUserToAddRows = False}
        grid.Columns.Add("Callsign", "Call sign")
        grid.Columns.Add("Remarks", "Notes")
        grid.Columns.Add("City", "Town")
        grid.Rows.Add("K1A", "Smith, J", DBNull.Value)
        grid.Rows.Add(DBNull.Value, "x", "Boston")

        Assert.Single(Answering("OK", Sub() ExportDGVToCSV("out.csv", grid)))
        ' The header uses column names, not header texts, the comma in "Smith, J" is removed, and
        ' DBNull cells are written as empty fields.
        Assert.Equal({"Callsign,Remarks,City", "K1A,Smith J,", ",x,Boston"}, IO.File.ReadAllLines("out.csv"))
    End Sub

    <Fact>
    Public Sub WithActiveLinksAnchorsMailAndWebOnly()
        ' The text is HTML-encoded first, so the encoded tags stay as text, and the "&amp;" in the
        ' URL is kept in both its href and its label.
        Dim html As String = WithActiveLinks(Net.WebUtility.HtmlEncode("Mail k1a@example.com <b>or</b> see http://example.com/rpt?a=1&b=2 now"))
        Assert.Equal("Mail <a href=""mailto:k1a@example.com"">k1a@example.com</a> &lt;b&gt;or&lt;/b&gt; see " &
                     "<a href='http://example.com/rpt?a=1&amp;b=2' target=""_blank"">http://example.com/rpt?a=1&amp;b=2</a> now", html)
    End Sub

End Class
