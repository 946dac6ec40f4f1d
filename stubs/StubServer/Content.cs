// Part of the stand-in services: the content web service (SOAP 1.1 at /content/) and the content site files (/site/), from Data/content/catalogue.json.
using System.Collections.Concurrent;
using System.Data;
using System.IO.Compression;
using System.Text;
using System.Text.Json;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Serialization;

static class Content
{
    const string Ns = "http://content.example/", Xsi = "http://www.w3.org/2001/XMLSchema-instance";
    record Doc(string Name, string Type, string Description, string Text);
    record Model(string Id, string Description, string Type, string TypeDescription, string Units, string Manufacturer, string[] Keywords,
        string Submitted, string Updated, string Revision, string User, string File, string Path, int[] Image, bool Demo, string[] Items,
        Doc[] Docs, string[] Notes);
    record Manufacturer(string Id, string Name);
    record User(string Username, string Password);
    record Catalogue(User[] Users, Manufacturer[] Manufacturers, Model[] Models);
    record Download(string ModelId, string User, DateTime Time);

    static Catalogue catalogue;
    static readonly Dictionary<string, byte[]> site = new(StringComparer.OrdinalIgnoreCase);
    static readonly ConcurrentQueue<Download> downloads = new();

    public static void Map(WebApplication app, string data)
    {
        catalogue = JsonSerializer.Deserialize<Catalogue>(File.ReadAllText(System.IO.Path.Combine(data, "content", "catalogue.json")),
            new JsonSerializerOptions { PropertyNameCaseInsensitive = true });
        foreach (var m in catalogue.Models) AddSiteFiles(m);
        app.MapGet("/site/{**path}", (string path) =>
            path == null ? Results.Text(string.Join("\n", site.Keys)) : site.TryGetValue(path, out var bytes) ? Results.Bytes(bytes, "application/octet-stream") : Results.NotFound());
        app.MapPost("/content/{**path}", async (HttpRequest request) =>
        {
            var body = (await XDocument.LoadAsync(request.Body, LoadOptions.None, default)).Root.Elements().First(e => e.Name.LocalName == "Body").Elements().First();
            string Arg(string name) => body.Elements().FirstOrDefault(e => e.Name.LocalName == name)?.Value ?? "";
            try { return Results.Text(Envelope(body.Name.LocalName, w => Answer(body.Name.LocalName, Arg, w)), "text/xml; charset=utf-8"); }
            catch (Exception ex)
            {
                return Results.Text(Envelope(null, w => { w.WriteStartElement("soap", "Fault", null); w.WriteElementString("faultcode", "soap:Server");
                    w.WriteElementString("faultstring", ex.Message); w.WriteEndElement(); }), "text/xml; charset=utf-8", statusCode: 500);
            }
        });
    }

    // Model file (an .iez package holds the .ITM items), image and documents, at the paths the program builds from SiteAddress.
    static void AddSiteFiles(Model m)
    {
        byte[] file;
        if (System.IO.Path.GetExtension(m.File).ToLowerInvariant() == ".iez")
        {
            using var ms = new MemoryStream();
            using (var zip = new ZipArchive(ms, ZipArchiveMode.Create))
                foreach (var item in m.Items)
                    using (var w = new StreamWriter(zip.CreateEntry(item).Open())) w.Write("ITM " + System.IO.Path.GetFileNameWithoutExtension(item) + " from " + m.Description);
            file = ms.ToArray();
        }
        else file = Encoding.UTF8.GetBytes("ITM " + m.Description);
        site[FileName(m)] = file;
        site[ImageName(m)] = Png(m.Image[0], m.Image[1], m.Id.GetHashCode());
        foreach (var d in m.Docs) site[(d.Type == "pricelist" ? "pricelists/" : "documents/") + d.Name] = Encoding.UTF8.GetBytes(d.Text);
    }

    static string FileName(Model m) => $"Models/{m.Type}/Files/{m.Id}{System.IO.Path.GetExtension(m.File)}";
    static string ImageName(Model m) => $"Models/{m.Type}/Images/{m.Id}.png";
    static string ManufacturerName(Model m) => catalogue.Manufacturers.First(x => x.Id == m.Manufacturer).Name;
    static bool Same(string a, string b) => string.Equals(a, b, StringComparison.OrdinalIgnoreCase);
    static bool HasWord(Model m, string word) =>
        word != "" && (m.Keywords.Any(k => Same(k, word)) || m.Description.Contains(word, StringComparison.OrdinalIgnoreCase));

    static void Answer(string op, Func<string, string> arg, XmlWriter w)
    {
        switch (op)
        {
            case "getSearchResults":
                var terms = arg("searchKeywords").Split(',', StringSplitOptions.RemoveEmptyEntries | StringSplitOptions.TrimEntries);
                int matchNumber = int.Parse(arg("matchNumber"));
                string desc = arg("modelDescription"), plural = arg("pluralSingularKeyword");
                WriteTable(w, op, ModelTable(catalogue.Models.Where(m =>
                    (arg("modelType") == "" || Same(m.Type, arg("modelType")))
                    && (arg("modelDimType") == "" || Same(m.Units, arg("modelDimType")))
                    && (arg("modelManufacturer") == "" || Same(ManufacturerName(m), arg("modelManufacturer")))
                    && (arg("modelFileExtension") == "" || Same(System.IO.Path.GetExtension(m.File), arg("modelFileExtension")))
                    && (terms.Length == 0 || (desc != "" && m.Description.Contains(desc, StringComparison.OrdinalIgnoreCase))
                        || terms.Count(t => HasWord(m, t) || (matchNumber == 1 && HasWord(m, plural))) >= matchNumber))));
                break;
            case "getlatestResults":
                WriteTable(w, op, ModelTable(catalogue.Models.OrderByDescending(m => m.Updated).Take(4)));
                break;
            case "getDemoModels":
                WriteTable(w, op, ModelTable(catalogue.Models.Where(m => m.Demo)));
                break;
            case "getSearchKeywords":
                WriteTable(w, op, Table("Keywords", new[] { "keyword" }, catalogue.Models.SelectMany(m => m.Keywords).Distinct().Order().Select(k => new object[] { k })));
                break;
            case "getSearchManufacturers":
                WriteTable(w, op, Table("Manufacturers", new[] { "ManufacturerID", "ManufacturerName" },
                    catalogue.Manufacturers.OrderBy(x => x.Name).Select(x => new object[] { x.Id, x.Name })));
                break;
            case "getModelNotes":
                WriteTable(w, op, Table("Notes", new[] { "ModelNotes" }, Find(arg("modelID")).Notes.Select(n => new object[] { n })));
                break;
            case "getModelDocuments":
                var model = Find(arg("modelID"));
                WriteTable(w, op, Table("Documents", new[] { "DateSubmitted", "ModelDocumentOriginalFileName", "ModelDocumentDescription" },
                    model.Docs.Select(d => new object[] { model.Submitted, d.Name, d.Description })));
                break;
            case "removeTempDocs":
                break; // the service keeps no temporary documents
            case "validateUser":
                bool valid = catalogue.Users.Any(u => u.Username == arg("username") && u.Password == arg("password"));
                w.WriteStartElement("validateUserResult", Ns);
                w.WriteStartElement("anyType", Ns); w.WriteAttributeString("xsi", "type", Xsi, "xsd:boolean"); w.WriteString(valid ? "true" : "false"); w.WriteEndElement();
                w.WriteStartElement("anyType", Ns); w.WriteAttributeString("xsi", "type", Xsi, "xsd:string"); w.WriteString(arg("username")); w.WriteEndElement();
                w.WriteEndElement();
                return;
            case "recordDownload":
                downloads.Enqueue(new Download(arg("modelId"), arg("userName"), DateTime.Now));
                break;
            case "createContentReport":
                DateTime start = XmlConvert.ToDateTime(arg("startDate"), XmlDateTimeSerializationMode.Local), end = XmlConvert.ToDateTime(arg("endDate"), XmlDateTimeSerializationMode.Local);
                WriteTable(w, op, Table("Report", new[] { "ModelID", "ModelDescription", "ManufacturerName", "Downloads" },
                    downloads.Where(d => d.Time >= start && d.Time <= end).GroupBy(d => d.ModelId, StringComparer.OrdinalIgnoreCase).OrderBy(g => g.Key)
                        .Select(g => { var m = Find(g.Key); return new object[] { m.Id, m.Description, ManufacturerName(m), g.Count() }; }), typeof(int)));
                break;
            default:
                throw new InvalidOperationException("Unknown operation " + op);
        }
    }

    static Model Find(string id) => catalogue.Models.First(m => Same(m.Id, id));

    static DataTable ModelTable(IEnumerable<Model> models)
    {
        var columns = new[] { "ModelID", "ModelDescription", "ModelOriginalFileName", "ManufacturerName", "DateSubmitted", "ModelUpdated",
            "ModelTypeDescription", "ModelType", "ModelRevisionNumber", "Username", "FileSize", "ModelImageFileName", "ModelImageOriginalFileName",
            "ModelFileName", "ModelDocs", "ModelDefaultPath", "ModelDimensionTypeName", "ModelNoItems", "imgWidth", "imgHeight" };
        return Table("Results", columns, models.Select(m => new object[] { m.Id, m.Description, m.File, ManufacturerName(m), m.Submitted, m.Updated,
            m.TypeDescription, m.Type, m.Revision, m.User, site[FileName(m)].Length + " bytes", ImageName(m), System.IO.Path.ChangeExtension(m.File, ".png"),
            FileName(m), string.Join(",", m.Docs.Select(d => d.Name + "/" + d.Type)), m.Path, m.Units, Math.Max(1, m.Items.Length), m.Image[0], m.Image[1] }), typeof(int), 3);
    }

    // String columns, then the last intColumns columns of type lastType.
    static DataTable Table(string name, string[] columns, IEnumerable<object[]> rows, Type lastType = null, int intColumns = 1)
    {
        var t = new DataTable(name);
        for (int i = 0; i < columns.Length; i++)
            t.Columns.Add(columns[i], lastType != null && i >= columns.Length - intColumns ? lastType : typeof(string));
        foreach (var r in rows) t.Rows.Add(r);
        t.AcceptChanges();
        return t;
    }

    // A DataTable as an .asmx service answers it: schema and diffgram inside the Result element.
    static void WriteTable(XmlWriter w, string op, DataTable t)
    {
        w.WriteStartElement(op + "Result", Ns);
        ((IXmlSerializable)t).WriteXml(w);
        w.WriteEndElement();
    }

    static string Envelope(string op, Action<XmlWriter> content)
    {
        var sb = new StringBuilder();
        using (var w = XmlWriter.Create(sb, new XmlWriterSettings { OmitXmlDeclaration = false, Encoding = Encoding.UTF8 }))
        {
            w.WriteStartElement("soap", "Envelope", "http://schemas.xmlsoap.org/soap/envelope/");
            w.WriteAttributeString("xmlns", "xsi", null, Xsi);
            w.WriteAttributeString("xmlns", "xsd", null, "http://www.w3.org/2001/XMLSchema");
            w.WriteStartElement("soap", "Body", null);
            if (op != null) w.WriteStartElement(op + "Response", Ns);
            content(w);
            if (op != null) w.WriteEndElement();
            w.WriteEndElement();
            w.WriteEndElement();
        }
        return sb.ToString().Replace("encoding=\"utf-16\"", "encoding=\"utf-8\"");
    }

    // A small solid-colour PNG standing for a model's picture.
    static byte[] Png(int width, int height, int seed)
    {
        var rgb = new[] { (byte)(seed & 0x7f | 0x80), (byte)(seed >> 8 & 0x7f | 0x80), (byte)(seed >> 16 & 0x7f | 0x80) };
        var raw = new MemoryStream();
        for (int y = 0; y < height; y++) { raw.WriteByte(0); for (int x = 0; x < width; x++) raw.Write(rgb); }
        var png = new MemoryStream();
        png.Write(new byte[] { 0x89, 0x50, 0x4E, 0x47, 0x0D, 0x0A, 0x1A, 0x0A });
        void Chunk(string type, byte[] d)
        {
            var td = Encoding.ASCII.GetBytes(type).Concat(d).ToArray();
            png.Write(BigEndian((uint)d.Length)); png.Write(td); png.Write(BigEndian(Crc32(td)));
        }
        Chunk("IHDR", BigEndian((uint)width).Concat(BigEndian((uint)height)).Concat(new byte[] { 8, 2, 0, 0, 0 }).ToArray());
        var z = new MemoryStream();
        using (var zs = new ZLibStream(z, CompressionLevel.SmallestSize)) raw.WriteTo(zs);
        Chunk("IDAT", z.ToArray());
        Chunk("IEND", Array.Empty<byte>());
        return png.ToArray();
    }

    static uint Crc32(byte[] data)
    {
        uint c = 0xFFFFFFFF;
        foreach (var b in data) { c ^= b; for (int k = 0; k < 8; k++) c = (c & 1) != 0 ? 0xEDB88320 ^ (c >> 1) : c >> 1; }
        return ~c;
    }

    static byte[] BigEndian(uint v) => new[] { (byte)(v >> 24), (byte)(v >> 16), (byte)(v >> 8), (byte)v };
}
