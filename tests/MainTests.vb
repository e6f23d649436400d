''' <summary>
''' Each job of the main window on the stand-in data in stubs/radioid, which the download reads
''' (DownloadServer in tests/App.config).
''' </summary>
Public Class MainTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from a fresh window and a
    ''' fresh download.
    ''' </summary>
    Private ReadOnly f As New frmMain

    Public Sub New()
        ' Any message box raised while the window loads and downloads is answered with OK, so the
        ' constructor does not block.
        Answering("OK", Sub()
                            f.Show()
                            f.btnDownload.PerformClick()
                        End Sub)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        f.Dispose()
    End Sub

    Private Function Column(ByVal name As String) As String()
        ' Cells are read by column name, so the same helper works for either table.
        Return f.DataGridView1.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(name).Value.ToString).ToArray()
    End Function

    <Fact>
    Public Sub FirstStartOpensWithoutAnError()
        ' The connection is closed before the file is deleted, so the database file is not held
        ' open by it.
        CloseConnection()
        IO.File.Delete(DataBaseName)
        Using g As New frmMain
            ' An empty result means no window opened while the form loaded.
            Assert.Empty(Answering("OK", Sub() g.Show()))
        End Using
        ' Loading must not create the database file.
        Assert.False(IO.File.Exists(DataBaseName))
    End Sub

    <Fact>
    Public Sub DownloadImportsTheThreeFiles()
        Assert.Equal(5, Column("Radio_ID").Length)
        Assert.Equal(2, GetDataTable("select * from Map", DataBaseName, "Map").Rows.Count)
    End Sub

    <Fact>
    Public Sub BrowseShowsTheChosenTable()
        f.btnRepeaters.PerformClick()
        Assert.Equal({"DB0MUC", "DB0FFM", "W1BOS", "W1WOR", "KH6RPT"}, Column("Callsign"))
        f.btnUsers.PerformClick()
        Assert.Equal(5, Column("Radio_ID").Length)
    End Sub

    <Fact>
    Public Sub FilterNarrowsByCountryStateAndCity()
        f.btnRepeaters.PerformClick()
        ' The country list holds the distinct countries of the Repeaters table.
        Assert.Equal({"Germany", "United States"}, f.cboCountry.Items.Cast(Of String))
        f.cboCountry.SelectedItem = "United States"
        Assert.Equal({"W1BOS", "W1WOR", "KH6RPT"}, Column("Callsign"))
        ' The apostrophe in "Hawai'i" must survive the quoted list query, and the empty result
        ' below shows no error box opened.
        Assert.Equal({"Hawai'i", "Massachusetts"}, f.cboState.Items.Cast(Of String))
        Assert.Empty(Answering("OK", Sub() f.cboState.SelectedItem = "Hawai'i"))
        Assert.Equal({"Honolulu"}, f.cboCity.Items.Cast(Of String))
        f.cboState.SelectedItem = "Massachusetts"
        Assert.Equal({"W1BOS", "W1WOR"}, Column("Callsign"))
        f.cboCity.SelectedItem = "Worcester"
        Assert.Equal({"W1WOR"}, Column("Callsign"))

        ' Choosing the table again drops the filter and clears the State list.
        f.btnRepeaters.PerformClick()
        Assert.Equal(5, Column("Callsign").Length)
        Assert.Empty(f.cboState.Items)
    End Sub

    <Fact>
    Public Sub ExportWritesTheGridAsShown()
        f.cboCountry.SelectedItem = "Germany"
        ' The file is deleted first, so the check reads only this export, which holds just the
        ' German rows and leaves an empty Remarks as a trailing comma.
        MyDocumentsFolder = Environment.CurrentDirectory
        IO.File.Delete("grid.csv")
        f.SaveFileDialog1.FileName = "grid.csv"
        Answering("Save", Sub() f.btnExport.PerformClick())
        Assert.Equal({"Radio_ID,Callsign,Surname,Name,City,State,Country,Remarks",
                      "2621001,DL1ABC,Muller,Hans,Munchen,Bayern,Germany,DMR",
                      "2621002,DL2XYZ,Schmidt,Eva,Frankfurt,Hessen,Germany,"}, IO.File.ReadAllLines("grid.csv"))
    End Sub

    <Fact>
    Public Sub DeleteAsksThenEmptiesTheTable()
        ' Answering "No" leaves all five rows, and the box captioned "Delete Records" is the only
        ' window that opened.
        Assert.Equal({"Delete Records"}, Answering("No", Sub() f.btnDelete.PerformClick()))
        Assert.Equal(5, Column("Radio_ID").Length)
        Answering("Yes", Sub() f.btnDelete.PerformClick())
        Assert.Empty(Column("Radio_ID"))
        Assert.Empty(f.cboCountry.Items)
    End Sub

    <Fact>
    Public Sub DoubleClickOnARepeaterOpensItsInfo()
        f.btnRepeaters.PerformClick()
        ' OnCellDoubleClick is protected, so it is invoked through reflection to raise
        ' CellDoubleClick without a mouse.
        Dim doubleClick = GetType(DataGridView).GetMethod("OnCellDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Assert.Equal({"Repeater Info"}, Answering("", Sub() doubleClick.Invoke(f.DataGridView1, {New DataGridViewCellEventArgs(0, 0)})))
        f.btnUsers.PerformClick()
        ' On the Users table the same double click opens no window.
        Assert.Empty(Answering("", Sub() doubleClick.Invoke(f.DataGridView1, {New DataGridViewCellEventArgs(0, 0)})))
    End Sub

End Class
