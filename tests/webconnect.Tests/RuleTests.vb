Imports System.IO.Compression
Imports System.Xml
Imports System.Xml.Linq
Imports webconnect

' The rules the jobs rest on: ITM items of a package become import XML entries, a created package
' installs back as it was, and the search criteria select the content.
Public Class RuleTests
    <Fact>
    Public Sub ImportXml_ItemsOfAnIezPackage()
        ' StartAs sets the arguments and working directory without running the form, so ExtractITM
        ' can be called on a new form directly.
        Dim dir = Ui.NewDir()
        Ui.StartAs(dir, "-xml=import.xml")
        ' An .iez package with two ITM items in nested folders and one file that is not an ITM
        ' item.
        Using zip = ZipFile.Open(Path.Combine(dir, "model.iez"), ZipArchiveMode.Create)
            zip.CreateEntry("Duct/Round/Bend.ITM").Open().Close()
            zip.CreateEntry("Caps/Cap.ITM").Open().Close()
            zip.CreateEntry("readme.txt").Open().Close()
        End Using
        Dim form As New frmWebConnect()
        Dim writer As New XmlTextWriter(Path.Combine(dir, "import.xml"), Text.Encoding.UTF8)
        Dim count = 0
        Dim files As New List(Of String)
        writer.WriteStartElement("import")
        ' ExtractITM writes one object element per ITM item into the open import element, counts
        ' the items in count and adds each file it copies out to files.
        Assert.True(form.ExtractITM(writer, "model.iez", "prod.txt", "2024-01-01", "demo", count, "produpdate", files, "m.png", "orig.png"))
        writer.WriteEndElement()
        writer.Close()

        ' The readme entry is skipped, so only the two ITM items are counted, and its temporary
        ' unpacking folder is removed afterwards.
        Assert.Equal(2, count)
        Assert.All(files, Sub(f) Assert.True(File.Exists(Path.Combine(dir, f))))
        Assert.False(Directory.Exists(Path.Combine(dir, "TempIEZ")))
        Dim objects = XDocument.Load(Path.Combine(dir, "import.xml")).Root.Elements("object").OrderBy(Function(o) o.@description).ToList()
        ' Description is the item's file name without extension, path its folder inside the
        ' package, and id "Download" followed by a number counting from 1.
        Assert.Equal({"Bend|Duct/Round|Download2", "Cap|Caps|Download1"}.OrderBy(Function(s) s), objects.Select(Function(o) o.@description & "|" & o.@path & "|" & o.@id).OrderBy(Function(s) s))
        Dim bend = objects(0).Elements("file").ToList()
        ' Each object gets three file elements: the model with its original name, the image with
        ' orig.png as original name, and the produpdate file with none.
        Assert.Equal({"object|Bend.ITM", "image|orig.png", "produpdate|"}, bend.Select(Function(f) f.@type & "|" & f.@originalfilename))
        ' The model element's value is one of the files copied out, the image's is the given image
        ' file, and produpdate's is the given product file.
        Assert.Equal({files.First(Function(f) bend(0).Value = f), "m.png", "prod.txt"}, bend.Select(Function(f) f.Value))
        Assert.Equal("Level1|2024-01-01|demo|Download Complete", objects(0).@level & "|" & objects(0).@datesubmitted & "|" & objects(0).@usersubmitted & "|" & objects(0).@status)
    End Sub

    <Fact>
    Public Sub Package_CreatedPackageInstallsBack()
        ' The -metric argument lets this run add the metric round duct entry to the download list.
        Dim created = Ui.Run({"-xml=made.xml", "-metric"}, Sub(u)
            u.SaveAs = Path.Combine(u.Dir, "round.ipk")
            u.ClickItem("Round duct spirals", "btntsAdd")
            u.Find(Of Button)("btnCreatePackage").PerformClick()
        End Sub)
        Dim package = Path.Combine(created.Dir, "round.ipk")
        Dim installed = Ui.Run({"-xml=got.xml"}, Sub(u)
            u.SaveAs = package
            u.Find(Of Button)("btnInstallPackage").PerformClick()
        End Sub)
        Using zip = ZipFile.OpenRead(package)
            For Each entry In zip.Entries
                ' The installing run renames the XML entry to its own -xml name, so made.xml is
                ' compared with got.xml; every other entry must match byte for byte.
                Dim target = Path.Combine(installed.Dir, If(entry.Name = "made.xml", "got.xml", entry.Name))
                Using s = entry.Open(), m As New MemoryStream()
                    s.CopyTo(m)
                    Assert.Equal(m.ToArray(), File.ReadAllBytes(target))
                End Using
            Next
            Assert.Equal(4, zip.Entries.Count) ' model, image, install times, xml
        End Using
        Dim xml = XDocument.Load(Path.Combine(installed.Dir, "got.xml")).Root
        Assert.Equal("Round duct spirals", xml.Element("object").@description)
        ' The last file element of the last object has type installtimes.
        Assert.Equal("installtimes", xml.Elements("object").Last().Elements("file").Last().@type)
    End Sub

    <Theory>
    <InlineData("", "", "", "elbows", 1, "elbow", "Rectangular duct fittings")>
    <InlineData("", "", "", "duct,round", 2, "duct,rounds", "Round duct spirals")>
    <InlineData("", "", "", "duct,copper", 2, "duct,coppers", "")>
    <InlineData("Level1", "Metric", "Acme Ducting", "", 0, "s", "Round duct spirals")>
    <InlineData("", "Metric", "", "unit", 1, "units", "Fan coil unit")>
    <InlineData("Level2", "", "Breeze Units", "", 0, "s", "Air handling unit")>
    Public Sub Search_CriteriaSelectContent(level As String, units As String, manufacturer As String, keywords As String, matchNumber As Integer, pluralSingular As String, expected As String)
        ' Calls the service directly; the keywords go in two argument places, and the match number
        ' and alternate spelling string come with each data row.
        Server.EnsureUp()
        Dim client As New ServiceReference.contentwebconnectSoapClient()
        Dim found = client.getSearchResults(level, units, keywords, manufacturer, keywords, matchNumber, "", pluralSingular)
        ' Expected names are joined by commas, so an empty string means the search returned no
        ' rows.
        Assert.Equal(expected, String.Join(",", found.Rows.Cast(Of DataRow)().Select(Function(r) r("ModelDescription"))))
    End Sub
End Class
