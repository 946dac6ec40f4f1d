Imports System.IO.Compression
Imports System.Xml.Linq
Imports webconnect

' One test per job of the content download program (W1-W9), through the form as the program runs it.
Public Class JobTests
    ''' <summary>
    ''' Model ids the content service uses for the rectangular duct entry and the air handling
    ''' entry; W4 and W5 expect downloaded and packaged files named after them.
    ''' </summary>
    Public Const Rect As String = "0b6d1c1e-5a0f-4c61-9f0e-1a2b3c4d5e01"
    Public Const Air As String = "0b6d1c1e-5a0f-4c61-9f0e-1a2b3c4d5e04"

    <Fact>
    Public Sub W1_ArgumentCheck()
        ' With no arguments the form disposes itself before the body ends, after exactly one error
        ' message; an unknown argument does the same with a different text.
        Dim missing = Ui.Run({}, Sub(u) Assert.True(u.Form.IsDisposed))
        Assert.Equal({"Error|Missing Parameters"}, missing.Messages)
        Dim incorrect = Ui.Run({"-metric"}, Sub(u) Assert.True(u.Form.IsDisposed))
        Assert.Equal({"Error|Incorrect Parameters"}, incorrect.Messages)
        ' A rejected start writes nothing into the working directory, not even the import file.
        Assert.Empty(Directory.GetFiles(incorrect.Dir))
    End Sub

    <Fact>
    Public Sub W1_Start()
        Ui.Run({"-xml=import.xml"}, Sub(u)
            Assert.Equal("Displaying Latest Available Content", u.Find(Of Label)("lblResultsInfo").Text)
            ' The start screen lists the latest content; this order is alphabetical by
            ' description.
            Assert.Equal({"Copper pipe fittings", "Fan coil unit", "Rectangular duct fittings", "Round duct spirals"}, u.Shown())
            Dim first = u.Repeater.Controls(0)
            Assert.Equal("Nordic Pipe|Metric|3", first.Controls("lblManufacturerInfo").Text & "|" & first.Controls("lblUnitsInfo").Text & "|" & first.Controls("lblNoOfItemsInfo").Text)
            ' One image per shown entry is saved under WebconnectImages in the working directory,
            ' and each picture box loads its image from there.
            Assert.Equal(4, Directory.GetFiles(Path.Combine(u.Dir, "WebconnectImages"), "*.png").Length)
            Assert.StartsWith(u.Dir, CType(first.Controls("PictureBox1"), PictureBox).ImageLocation)
            Dim manufacturers = u.Find(Of ComboBox)("cmbManufacturer")
            Assert.Equal("<Any>", manufacturers.Text)
            Assert.Equal(4, manufacturers.Items.Count)
            Assert.Contains("elbow", u.Find(Of TextBox)("txtKeywords").AutoCompleteCustomSource.Cast(Of String)())
        End Sub)
    End Sub

    <Fact>
    Public Sub W2_Search()
        Dim r = Ui.Run({"-xml=import.xml"}, Sub(u)
            ' Ui.Search defaults mean all levels, both unit systems and any manufacturer.
            u.Search("fittings")
            Assert.Equal({"Rectangular duct fittings", "Copper pipe fittings"}, u.Shown())
            Assert.Equal("Your search returned 2 results", u.Find(Of Label)("lblResultsInfo").Text)
            ' The Level2 filter leaves only the air handling unit, while the Metric filter leaves
            ' only the fan coil unit.
            u.Search("unit", level:="rdbLevel2")
            Assert.Equal({"Air handling unit"}, u.Shown())
            u.Search("unit", units:="rbUnitsMetric")
            Assert.Equal({"Fan coil unit"}, u.Shown())
            u.Search("", manufacturer:="Nordic Pipe")
            Assert.Equal({"Copper pipe fittings"}, u.Shown())
            ' Both comma-separated keywords must match, and no entry has both, so nothing is shown
            ' and a message box reports it.
            u.Search("duct, copper")
            Assert.Empty(u.Shown())
            Assert.Equal("Your search returned 0 results", u.Find(Of Label)("lblResultsInfo").Text)
            ' With no keywords and no manufacturer selected, the search is refused with a message
            ' and the progress bar stays hidden.
            u.Find(Of ComboBox)("cmbManufacturer").SelectedIndex = -1
            u.Find(Of TextBox)("txtKeywords").Text = ""
            u.Find(Of Button)("btnSearch").PerformClick()
            Assert.False(u.Find(Of ProgressBar)("ProgressBar1").Visible)
            u.Search("fittings")
            Assert.Equal(2, u.Shown().Length)
        End Sub)
        ' The messages arrive in the order raised: first the empty result of the two-keyword
        ' search, then the refused empty search.
        Assert.Equal({"Information|Your Search Returned no Results", "Info|Please Enter Search Criteria"}, r.Messages)
    End Sub

    <Fact>
    Public Sub W3_DownloadList()
        Dim r = Ui.Run({"-xml=import.xml"}, Sub(u)
            Dim list = u.Find(Of ListView)("lstDownLoadList")
            ' The copper entry is Metric and this run has no -metric argument, so adding it is
            ' refused; the second add of the duct entry raises the duplicate message.
            u.ClickItem("Copper pipe fittings", "btntsAdd")
            u.ClickItem("Rectangular duct fittings", "btntsAdd")
            u.ClickItem("Rectangular duct fittings", "btntsAdd")
            Assert.Equal({"Rectangular duct fittings"}, list.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
            ' Go to entry shows only that list entry and the Back button; Back restores the four
            ' latest entries and hides itself.
            u.MenuClick(0, "GoToModelEntryToolStripMenuItem")
            Assert.Equal({"Rectangular duct fittings"}, u.Shown())
            Assert.Equal("Viewing Download Entry: Rectangular duct fittings", u.Find(Of Label)("lblResultsInfo").Text)
            u.Find(Of Button)("btnBack").PerformClick()
            Assert.Equal(4, u.Shown().Length)
            Assert.False(u.Find(Of Button)("btnBack").Visible)
            u.MenuClick(0, "DeleteEntryFromListToolStripMenuItem")
            Assert.Equal(0, list.Items.Count)
        End Sub)
        Assert.Equal({"Invalid Operation|Download Metric Content to Imperial Configuration", "Information|The Content Entry is Already in the List"}, r.Messages)
    End Sub

    <Fact>
    Public Sub W4_Download()
        ' The service counts downloads per model for each day, so the test compares the counts
        ' before and after, and earlier runs on the same day do not matter.
        Dim before = Downloads()
        Dim r = Ui.Run({"-xml=import.xml"}, Sub(u)
            ' Imperial units with keyword "unit" show only the air handling unit, whose model is
            ' an ITM file; "elbow" finds the rectangular duct entry, whose model is an .iez
            ' package.
            u.Search("unit", units:="rbUnitsImperial")
            u.ClickItem("Air handling unit", "btntsAdd")
            u.Search("elbow")
            u.ClickItem("Rectangular duct fittings", "btntsAdd")
            ' A finished download closes the form, which the body checks straight after the click.
            u.Find(Of Button)("btnDownload").PerformClick()
            Assert.True(u.Form.IsDisposed)
        End Sub)
        ' Each entry leaves its model file and image named by model id, plus its associated
        ' documents under their own names.
        For Each f In {Rect & ".iez", Rect & ".png", "acme-products.txt", "acme-prices.csv", Air & ".ITM", Air & ".png", "ahu-manual.txt"}
            Assert.True(File.Exists(Path.Combine(r.Dir, f)), f)
        Next
        Assert.Equal(2, Directory.GetFiles(r.Dir, "*-*-*-*-*.ITM").Length - 1)
        Dim objects = XDocument.Load(Path.Combine(r.Dir, "import.xml")).Root.Elements("object").ToList()
        ' The .iez package contributes one object per ITM item it holds, next to one object for
        ' each entry; sorting by length, then by text, makes the comparison independent of write
        ' order.
        Assert.Equal({"Elbow", "Reducer", "Air handling unit", "Rectangular duct fittings"}, objects.Select(Function(o) o.@description).OrderBy(Function(d) d.Length).ThenBy(Function(d) d))
        Assert.All(objects, Sub(o) Assert.Equal("Download Complete", o.@status))
        ' Every object in the import file gets a distinct id.
        Assert.Equal(objects.Count, objects.Select(Function(o) o.@id).Distinct().Count())
        Dim after = Downloads()
        ' Each downloaded model adds exactly one download to today's report.
        Assert.Equal(1, after(Rect) - If(before.ContainsKey(Rect), before(Rect), 0))
        Assert.Equal(1, after(Air) - If(before.ContainsKey(Air), before(Air), 0))
    End Sub

    ' Downloads per model id as the content service reports them for today.
    Public Shared Function Downloads() As Dictionary(Of String, Integer)
        ' Calls the service directly rather than through the form; the range from today to
        ' tomorrow covers today, and ToDictionary throws if a model id appears in two rows.
        Dim client As New ServiceReference.contentwebconnectSoapClient()
        Dim report = client.createContentReport(Date.Today, Date.Today.AddDays(1))
        Return report.Rows.Cast(Of DataRow)().ToDictionary(Function(row) CStr(row("ModelID")), Function(row) CInt(row("Downloads")))
    End Function

    <Fact>
    Public Sub W5_CreatePackage()
        Dim r = Ui.Run({"-xml=import.xml"}, Sub(u)
            ' SaveAs is typed into the save dialog that the package button opens.
            u.SaveAs = Path.Combine(u.Dir, "pack.ipk")
            u.ClickItem("Rectangular duct fittings", "btntsAdd")
            u.Find(Of Button)("btnCreatePackage").PerformClick()
            ' Unlike a download, creating a package keeps the form open and empties the download
            ' list.
            Assert.False(u.Form.IsDisposed)
            Assert.Equal(0, u.Find(Of ListView)("lstDownLoadList").Items.Count)
        End Sub)
        Assert.Equal({"Success|Package Created Successfully"}, r.Messages)
        Using zip = ZipFile.OpenRead(Path.Combine(r.Dir, "pack.ipk"))
            Dim names = zip.Entries.Select(Function(e) e.FullName).ToList()
            ' Seven entries: the import XML, the .iez, two ITM files and further files of the
            ' entry; only those named here are checked.
            Assert.Equal(7, names.Count)
            Assert.Contains("import.xml", names)
            Assert.Contains(Rect & ".iez", names)
            Assert.Equal(2, names.Where(Function(n) n.EndsWith(".ITM")).Count())
        End Using
    End Sub

    <Fact>
    Public Sub W6_InstallPackage()
        ' The package is built by hand in its own directory: one XML entry with a different name
        ' and one empty ITM entry.
        Dim package = Path.Combine(Ui.NewDir(), "given.ipk")
        Using zip = ZipFile.Open(package, ZipArchiveMode.Create)
            Using w As New StreamWriter(zip.CreateEntry("any.xml").Open())
                w.Write("<import />")
            End Using
            zip.CreateEntry("Part.ITM").Open().Close()
        End Using
        Dim r = Ui.Run({"-xml=installed.xml"}, Sub(u)
            u.SaveAs = package
            u.Find(Of Button)("btnInstallPackage").PerformClick()
            Assert.True(u.Form.IsDisposed)
        End Sub)
        ' Installing writes the package's XML entry under the name given by -xml, while other
        ' entries keep their names.
        Assert.Equal("<import />", File.ReadAllText(Path.Combine(r.Dir, "installed.xml")))
        Assert.True(File.Exists(Path.Combine(r.Dir, "Part.ITM")))
        Assert.Equal(1, Directory.GetDirectories(r.Dir).Length) ' WebconnectImages; the unpacking folder is gone
    End Sub

    <Fact>
    Public Sub W7_ViewNotes()
        Dim docs = ""
        Dim r = Ui.Run({"-xml=import.xml"}, Sub(u)
            u.ClickItem("Rectangular duct fittings", "btntsViewNotes")
            ' The documents part is read while the first item's notes are the current ones.
            docs = u.Form.modelDocs() ' the associated documents part of the page, for the item acted on
            u.ClickItem("Copper pipe fittings", "btntsViewNotes")
        End Sub)
        ' The copper entry has no notes, so a message replaces the notes window and only one notes
        ' page is recorded.
        Assert.Equal({"Info|No Notes to View"}, r.Messages)
        ' Notes entries are "title|page text"; the title has 25 characters, so its first 26
        ' characters end at the separator.
        Assert.Equal("Rectangular duct fittings|", Assert.Single(r.Notes).Substring(0, 26)) ' the page itself: Mono's WebBrowser keeps no text
        Assert.Contains("Associated Documents", docs)
        Assert.Contains(Ui.Site & "Documents/acme-prices.csv", docs)
    End Sub

    <Fact>
    Public Sub W8_CloseWithoutDownload()
        ' Closing the form without downloading rewrites the object in the import file with status
        ' "aborted", keeping its id Download1.
        Dim r = Ui.Run({"-metric", "-xml=import.xml"}, Sub(u) u.Form.Close())
        Dim o = XDocument.Load(Path.Combine(r.Dir, "import.xml")).Root.Element("object")
        Assert.Equal("Download1|aborted", o.@id & "|" & o.@status)
    End Sub

    <Fact>
    Public Sub W9_Functions()
        Server.EnsureUp()
        Dim dir = Ui.NewDir()
        ' Download returns True and saves the file under the last URL segment in the target
        ' directory; a URL with no file behind it returns False.
        Assert.True(webconnect_functions.Download(Ui.Site & "documents/ahu-manual.txt", dir, "File"))
        Assert.StartsWith("Air handling unit manual", File.ReadAllText(Path.Combine(dir, "ahu-manual.txt")))
        Assert.False(webconnect_functions.Download(Ui.Site & "documents/none.txt", dir, "File"))
        Directory.CreateDirectory(Path.Combine(dir, "WebconnectImages"))
        File.WriteAllText(Path.Combine(dir, "WebconnectImages", "cached.png"), "cached")
        ' For the Image kind, a copy already in WebconnectImages is used, so the file in dir holds
        ' the cached text.
        Assert.True(webconnect_functions.Download(Ui.Site & "Models/Level1/Images/cached.png", dir, "Image"))
        Assert.Equal("cached", File.ReadAllText(Path.Combine(dir, "cached.png")))

        ' Writing and reading back the registry values gives the same pair, while the stored
        ' Password value differs from the given password.
        webconnect_functions.writeRegistryEntries("user1", "secret")
        Assert.Equal({"user1", "secret"}, webconnect_functions.getRegistryEntries().Cast(Of String)())
        Assert.NotEqual("secret", Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\LANVEDEX\Webconnect", "Password", ""))
        ' Here getData returns a table without columns.
        Assert.Equal(0, webconnect_functions.getData().Columns.Count)
        Assert.True(webconnect_functions.IsConnectionAvailable()) ' the ConnectionCheckAddress setting names the stand-in site
    End Sub
End Class
