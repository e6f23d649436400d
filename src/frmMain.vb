''' <summary>
''' A window that downloads three JSON files into DataFolder, rebuilds the SQLite database from
''' them, and shows the Users or Repeaters table in a grid with cascading Country, State and City
''' filters. The field tbl is the shared state: every query, list fill and filter reads it, and only
''' ShowTable changes it. Picking a country filters the grid and refills State, which empties City;
''' picking a state does the same for City. Export writes the grid as it stands, and a double click
''' on a Repeaters row opens that row's Map_Info in frmMapInfo.
''' </summary>
Public Class frmMain

    ''' <summary>
    ''' The table the grid shows: Users or Repeaters.
    ''' </summary>
    Private tbl As String = "Users"

    ''' <summary>
    ''' With no file, the grid and lists stay empty until a download builds the database.
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Opening a missing database would create it empty, and its queries would fail.
        If IO.File.Exists(DataBaseName) Then ShowTable(tbl)
    End Sub

    ''' <summary>
    ''' DownloadServer in App.config, when set, takes the place of the host in URL_USR, URL_RPT and URL_MAP.
    ''' </summary>
    Private Function ServerUrl(ByVal url As String) As String
        Dim server As String = Configuration.ConfigurationManager.AppSettings("DownloadServer")
        ' An unset or empty setting leaves the URL unchanged.
        If String.IsNullOrEmpty(server) Then Return url
        Return server & New Uri(url).AbsolutePath
    End Function

    Private Sub btnDownload_Click(sender As Object, e As EventArgs) Handles btnDownload.Click
        ' A failure on any of the three files returns before the database is touched, so the
        ' current database and grid stay as they were.
        Try
            IO.Directory.CreateDirectory(DataFolder)
            Using wc As New Net.WebClient
                wc.DownloadFile(ServerUrl(URL_USR), DataFolder & "users.json")
                wc.DownloadFile(ServerUrl(URL_RPT), DataFolder & "rptrs.json")
                wc.DownloadFile(ServerUrl(URL_MAP), DataFolder & "map.json")
            End Using
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Download", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End Try
        ' The steps run in this order: close the connection, create the database, create its
        ' tables, parse each file, then reload the grid for the current table.
        CloseConnection()
        CreateDatabase(DataBaseName)
        CreateTables()
        ParseUsers(DataFolder & "users.json")
        ParseRepeaters(DataFolder & "rptrs.json")
        ParseMap(DataFolder & "map.json")
        ShowTable(tbl)
    End Sub

    Private Sub btnUsers_Click(sender As Object, e As EventArgs) Handles btnUsers.Click
        ShowTable("Users")
    End Sub

    Private Sub btnRepeaters_Click(sender As Object, e As EventArgs) Handles btnRepeaters.Click
        ShowTable("Repeaters")
    End Sub

    ''' <summary>
    ''' Shows all rows of the table and refills the Country list for it.
    ''' </summary>
    Private Sub ShowTable(ByVal name As String)
        tbl = name
        ' tbl is set first because GetDataTable here, and FillList and ShowWhere later, read it.
        DataGridView1.DataSource = GetDataTable(If(tbl = "Users", GETUSERS, GETREPEATERS), DataBaseName, tbl)
        FillList(cboCountry, If(tbl = "Users", GETCOUNTRY_USR, GETCOUNTRY_RPT))
    End Sub

    ''' <summary>
    ''' Fills the list from the query's first column and empties the lists that follow it.
    ''' </summary>
    Private Sub FillList(ByVal list As ToolStripComboBox, ByVal sql As String)
        ' Each list empties the ones below it: Country clears State and City, State clears City,
        ' and City clears neither.
        If list Is cboCountry Then cboState.Items.Clear()
        If list IsNot cboCity Then cboCity.Items.Clear()
        list.Items.Clear()
        For Each row As DataRow In GetDataTable(sql, DataBaseName, tbl).Rows
            list.Items.Add(row(0).ToString)
        Next
    End Sub

    ''' <summary>
    ''' Shows the rows of the table that match the where clause, whose values are @p0, @p1, ...
    ''' </summary>
    Private Sub ShowWhere(ByVal where As String, ByVal ParamArray values() As Object)
        ' The filter values are bound as parameters, so quotes in them need no escaping here,
        ' unlike in the list queries. For example, "Country = @p0 and State = @p1" with "United
        ' States" and "Massachusetts" binds @p0 and @p1 in that order.
        Dim da As System.Data.SQLite.SQLiteDataAdapter = GetDataAdapter(If(tbl = "Users", GETUSERS, GETREPEATERS) & " where " & where, DataBaseName)
        For i As Integer = 0 To values.Length - 1
            da.SelectCommand.Parameters.AddWithValue("@p" & i, values(i))
        Next
        Dim dt As New DataTable
        da.Fill(dt)
        DataGridView1.DataSource = dt
    End Sub

    Private Sub cboCountry_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboCountry.SelectedIndexChanged
        ' Index -1, which a cleared list reports, is skipped.
        If cboCountry.SelectedIndex < 0 Then Return
        ShowWhere("Country = @p0", cboCountry.Text)
        ' The list query is built by text substitution, so single quotes are doubled: "Hawai'i"
        ' becomes "Hawai''i".
        FillList(cboState, If(tbl = "Users", GETSTATE_USR, GETSTATE_RPT).Replace("%COUNTRY%", cboCountry.Text.Replace("'", "''")))
    End Sub

    Private Sub cboState_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboState.SelectedIndexChanged
        If cboState.SelectedIndex < 0 Then Return
        ' The country condition stays in, so the rows match both chosen lists.
        ShowWhere("Country = @p0 and State = @p1", cboCountry.Text, cboState.Text)
        FillList(cboCity, If(tbl = "Users", GETCITY_USR, GETCITY_RPT).Replace("%COUNTRY%", cboCountry.Text.Replace("'", "''")).Replace("%STATE%", cboState.Text.Replace("'", "''")))
    End Sub

    Private Sub cboCity_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboCity.SelectedIndexChanged
        If cboCity.SelectedIndex < 0 Then Return
        ShowWhere("Country = @p0 and State = @p1 and City = @p2", cboCountry.Text, cboState.Text, cboCity.Text)
    End Sub

    Private Sub btnExport_Click(sender As Object, e As EventArgs) Handles btnExport.Click
        SaveFileDialog1.InitialDirectory = MyDocumentsFolder
        If SaveFileDialog1.ShowDialog(Me) = DialogResult.OK Then
            ' Whatever the grid shows, filter included, is what gets exported.
            ExportDGVToCSV(SaveFileDialog1.FileName, DataGridView1)
        End If
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        ClearTable(tbl, DataBaseName)
        ' Reloading refills both the grid and the Country list from the table, so after a delete
        ' they show its current contents.
        ShowTable(tbl)
    End Sub

    Private Sub DataGridView1_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellDoubleClick
        ' Only the Repeaters grid is read for Map_Info, and header clicks (row index -1) are
        ' ignored.
        If tbl = "Repeaters" AndAlso e.RowIndex >= 0 Then
            Using info As New frmMapInfo(DataGridView1.Rows(e.RowIndex).Cells("Map_Info").Value.ToString)
                info.ShowDialog(Me)
            End Using
        End If
    End Sub

End Class
