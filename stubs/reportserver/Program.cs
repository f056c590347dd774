// Stands in for a report server's web service (ReportService2010.asmx, SOAP 1.1) and for the download tracker
// web service (Tracker_Service): a small HTTP server on 127.0.0.1 keeping the report catalog and the tracker
// records in files of its data folder (format in README.md). Usage: ReportServer.exe <port> <data folder>
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Xml;
using System.Xml.Linq;

namespace ReportServerStandIn
{
    class SoapFault : Exception
    {
        public readonly string FaultCode, ErrorCode;
        public SoapFault(string errorCode, string message, string faultCode = "soap:Client") : base(message)
        {
            ErrorCode = errorCode;
            FaultCode = faultCode;
        }
    }

    static class Program
    {
        static readonly XNamespace Soap = "http://schemas.xmlsoap.org/soap/envelope/";
        static readonly XNamespace R = "http://schemas.microsoft.com/sqlserver/reporting/2010/03/01/ReportServer";
        static readonly XNamespace RsError = "http://www.microsoft.com/sql/reportingservices";
        static readonly XNamespace T = "http://tempuri.org/";
        static readonly XNamespace Xsi = "http://www.w3.org/2001/XMLSchema-instance";

        static string dataDir;

        static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.Error.WriteLine("usage: ReportServer.exe <port> <data folder>");
                return 2;
            }
            dataDir = System.IO.Path.GetFullPath(args[1]);
            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + args[0] + "/");
            listener.Start();
            Console.WriteLine("Listening on http://127.0.0.1:" + args[0] + "/, data in " + dataDir);
            while (true)
            {
                var context = listener.GetContext();
                try { Handle(context); }
                catch (Exception e) { Console.Error.WriteLine(e); }
                finally { context.Response.Close(); }
            }
        }

        static void Handle(HttpListenerContext context)
        {
            var url = context.Request.Url;
            bool reportService = url.AbsolutePath.EndsWith("/ReportService2010.asmx", StringComparison.OrdinalIgnoreCase);
            if (context.Request.HttpMethod != "POST")
            {
                context.Response.StatusCode = 404;
                return;
            }
            object result;
            try
            {
                var operation = XDocument.Load(context.Request.InputStream).Root.Element(Soap + "Body").Elements().First();
                Console.WriteLine(operation.Name.LocalName + " " + url.AbsolutePath);
                result = reportService ? ReportService(operation) : Tracker(operation);
            }
            catch (Exception e)
            {
                var fault = e as SoapFault ?? new SoapFault(null, e.Message, "soap:Server");
                context.Response.StatusCode = 500;
                result = new XElement(Soap + "Fault", new XElement("faultcode", fault.FaultCode), new XElement("faultstring", fault.Message),
                    new XElement("faultactor", url.ToString()),
                    new XElement("detail", fault.ErrorCode == null ? null : new[] {
                        new XElement(RsError + "ErrorCode", fault.ErrorCode), new XElement(RsError + "HttpStatus", "400"),
                        new XElement(RsError + "Message", fault.Message) }));
            }
            var envelope = new XElement(Soap + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", Soap),
                new XAttribute(XNamespace.Xmlns + "xsi", Xsi), new XElement(Soap + "Body", result));
            context.Response.ContentType = "text/xml; charset=utf-8";
            using (var writer = XmlWriter.Create(context.Response.OutputStream, new XmlWriterSettings { Encoding = new UTF8Encoding(false) }))
                envelope.Save(writer);
        }

        // ---- report server ----

        static object ReportService(XElement op)
        {
            if (op.Name.Namespace != R)
                throw new SoapFault(null, "Server did not recognize the value of HTTP Header SOAPAction: " + op.Name + ".");
            var catalog = LoadCatalog();
            string path = Normalize((string)op.Element(R + "ItemPath"));
            switch (op.Name.LocalName)
            {
                case "GetSystemPermissions":
                    return Response(op, new XElement(R + "Permissions",
                        catalog.Root.Elements("SystemPermission").Select(p => new XElement(R + "Operation", p.Value))));
                case "ListChildren":
                    GetFolder(catalog, path);
                    bool recursive = (bool)op.Element(R + "Recursive");
                    return Response(op, new XElement(R + "CatalogItems", catalog.Root.Elements("Item")
                        .Where(i => recursive ? IsBelow(Path(i), path) : Same(ParentOf(Path(i)), path))
                        .Select(i => CatalogItem("CatalogItem", i))));
                case "CreateFolder":
                {
                    var item = NewItem(catalog, (string)op.Element(R + "Parent"), (string)op.Element(R + "Folder"), "Folder");
                    Save(catalog);
                    return Response(op, CatalogItem("ItemInfo", item));
                }
                case "DeleteItem":
                {
                    var item = Get(catalog, path);
                    catalog.Root.Elements("Item").Where(i => i == item || IsBelow(Path(i), path)).Remove();
                    Save(catalog);
                    return Response(op);
                }
                case "CreateCatalogItem":
                    return CreateCatalogItem(catalog, op);
                case "GetItemDataSources":
                    return Response(op, new XElement(R + "DataSources",
                        Get(catalog, path).Elements("DataSource").Select(d => new XElement(R + "DataSource",
                            new XElement(R + "Name", (string)d.Attribute("Name")), d.Attribute("Reference") == null ? null
                                : new XElement(R + "DataSourceReference", new XElement(R + "Reference", (string)d.Attribute("Reference")))))));
                case "SetItemDataSources":
                {
                    var item = Get(catalog, path);
                    foreach (var given in Array(op, "DataSources", "DataSource"))
                    {
                        var name = (string)given.Element(R + "Name");
                        var stored = item.Elements("DataSource").FirstOrDefault(d => Same((string)d.Attribute("Name"), name))
                            ?? throw new SoapFault("rsDataSourceNotFound", "The data source '" + name + "' cannot be found.");
                        stored.SetAttributeValue("Reference", Normalize((string)given.Element(R + "DataSourceReference")?.Element(R + "Reference")));
                    }
                    Save(catalog);
                    return Response(op);
                }
                case "SetProperties":
                {
                    var item = Get(catalog, path);
                    SetProperties(item, op.Element(R + "Properties"));
                    Save(catalog);
                    return Response(op);
                }
                case "SetItemParameters":
                {
                    var item = Get(catalog, path);
                    foreach (var given in Array(op, "Parameters", "ItemParameter"))
                    {
                        var name = (string)given.Element(R + "Name");
                        var stored = item.Elements("Parameter").FirstOrDefault(p => Same((string)p.Attribute("Name"), name))
                            ?? throw new SoapFault("rsUnknownReportParameter", "The report parameter '" + name + "' is not defined for '" + path + "'.");
                        foreach (var field in new[] { "Prompt", "PromptUser" })
                            if (given.Element(R + field) != null) stored.SetAttributeValue(field, (string)given.Element(R + field));
                        if (given.Element(R + "DefaultValues") != null)
                        {
                            stored.Elements("Value").Remove();
                            stored.Add(given.Element(R + "DefaultValues").Elements(R + "Value").Select(v => new XElement("Value", v.Value)));
                        }
                    }
                    Save(catalog);
                    return Response(op);
                }
            }
            throw new SoapFault(null, "Server did not recognize the value of HTTP Header SOAPAction: " + R + "/" + op.Name.LocalName + ".");
        }

        static object CreateCatalogItem(XDocument catalog, XElement op)
        {
            string type = (string)op.Element(R + "ItemType"), name = (string)op.Element(R + "Name");
            string parent = Normalize((string)op.Element(R + "Parent")), path = Join(parent, name);
            var definition = Convert.FromBase64String((string)op.Element(R + "Definition"));
            var item = Find(catalog, path);
            if (item != null && !(bool)op.Element(R + "Overwrite"))
                throw new SoapFault("rsItemAlreadyExists", "The item '" + path + "' already exists.");
            if (item == null) item = NewItem(catalog, parent, name, type);
            var warnings = new List<XElement>();
            if (type == "Report")
            {
                var rdl = XDocument.Load(new MemoryStream(definition));
                item.Elements("DataSource").Remove();
                item.Elements("Parameter").Remove();
                foreach (var ds in rdl.Descendants().Where(e => e.Name.LocalName == "DataSource" && e.Parent.Name.LocalName == "DataSources"))
                {
                    var dsName = (string)ds.Attribute("Name");
                    var reference = Child(ds, "DataSourceReference");
                    var target = reference == null ? null : reference.StartsWith("/") ? Normalize(reference) : Join(parent, reference);
                    item.Add(new XElement("DataSource", new XAttribute("Name", dsName), target == null ? null : new XAttribute("Reference", target)));
                    if (target != null && Find(catalog, target) == null)
                        warnings.Add(new XElement(R + "Warning", new XElement(R + "Code", "rsDataSourceReferenceNotPublished"),
                            new XElement(R + "Message", "The report '" + path + "' refers to the shared data source '" + reference +
                                "', which is not published on the report server.")));
                }
                foreach (var p in rdl.Descendants().Where(e => e.Name.LocalName == "ReportParameter"))
                    item.Add(new XElement("Parameter", new XAttribute("Name", (string)p.Attribute("Name")),
                        new XAttribute("Prompt", Child(p, "Prompt") ?? ""), new XAttribute("PromptUser", "true")));
            }
            Save(catalog);
            return Response(op, CatalogItem("ItemInfo", item), warnings.Count == 0 ? null : new XElement(R + "Warnings", warnings));
        }

        static XElement Response(XElement op, params object[] content) => new XElement(op.Name + "Response", content);

        static IEnumerable<XElement> Array(XElement op, string name, string itemName) =>
            op.Element(R + name)?.Elements(R + itemName) ?? Enumerable.Empty<XElement>();

        static string Child(XElement e, string localName) =>
            e.Elements().FirstOrDefault(c => c.Name.LocalName == localName)?.Value;

        static XElement CatalogItem(string elementName, XElement item) =>
            new XElement(R + elementName, new XElement(R + "Name", NameOf(Path(item))), new XElement(R + "Path", Path(item)),
                new XElement(R + "TypeName", (string)item.Attribute("Type")));

        static void SetProperties(XElement item, XElement properties)
        {
            if (properties == null) return;
            foreach (var p in properties.Elements(R + "Property"))
            {
                var name = (string)p.Element(R + "Name");
                item.Elements("Property").Where(e => Same((string)e.Attribute("Name"), name)).Remove();
                item.Add(new XElement("Property", new XAttribute("Name", name), new XAttribute("Value", (string)p.Element(R + "Value") ?? "")));
            }
        }

        // ---- catalog files ----

        static XDocument LoadCatalog()
        {
            var file = System.IO.Path.Combine(dataDir, "catalog.xml");
            var catalog = File.Exists(file) ? XDocument.Load(file) : new XDocument(new XElement("Catalog"));
            foreach (var item in catalog.Root.Elements("Item"))
            {
                item.SetAttributeValue("Path", Normalize(Path(item)));
                if (item.Attribute("Type") == null) item.SetAttributeValue("Type", "Folder");
            }
            return catalog;
        }

        static void Save(XDocument catalog) => catalog.Save(System.IO.Path.Combine(dataDir, "catalog.xml"));

        static XElement Find(XDocument catalog, string path) =>
            path == "/" ? new XElement("Item", new XAttribute("Path", "/"), new XAttribute("Type", "Folder"))
                : catalog.Root.Elements("Item").FirstOrDefault(i => Same(Path(i), Normalize(path)));

        static XElement Get(XDocument catalog, string path) =>
            Find(catalog, path) ?? throw new SoapFault("rsItemNotFound", "The item '" + path + "' cannot be found.");

        static XElement GetFolder(XDocument catalog, string path)
        {
            var item = Get(catalog, path);
            if ((string)item.Attribute("Type") != "Folder")
                throw new SoapFault("rsWrongItemType", "The operation you are attempting on item '" + path + "' is not allowed for this item type.");
            return item;
        }

        static XElement NewItem(XDocument catalog, string parent, string name, string type)
        {
            var path = Join(Normalize(parent), name);
            GetFolder(catalog, Normalize(parent));
            if (Find(catalog, path) != null)
                throw new SoapFault("rsItemAlreadyExists", "The item '" + path + "' already exists.");
            var item = new XElement("Item", new XAttribute("Path", path), new XAttribute("Type", type));
            catalog.Root.Add(item);
            return item;
        }

        static string Path(XElement item) => (string)item.Attribute("Path");
        static string Normalize(string path) => path == null ? null : "/" + path.Trim('/');
        static string Join(string parent, string name) => parent == "/" ? "/" + name : parent + "/" + name;
        static string ParentOf(string path) => path.LastIndexOf('/') <= 0 ? "/" : path.Substring(0, path.LastIndexOf('/'));
        static string NameOf(string path) => path.Substring(path.LastIndexOf('/') + 1);
        static bool Same(string a, string b) => string.Equals(a, b, StringComparison.OrdinalIgnoreCase);
        static bool IsBelow(string path, string folder) =>
            path != "/" && path.StartsWith(folder == "/" ? "/" : folder + "/", StringComparison.OrdinalIgnoreCase);

        // ---- download tracker ----

        // Each AddSetupData call is appended to tracker.xml with the values it carried and answered with the record's number.
        static object Tracker(XElement op)
        {
            if (op.Name != T + "AddSetupData")
                throw new SoapFault(null, "The message with Action '" + op.Name + "' cannot be processed at the receiver.");
            var file = System.IO.Path.Combine(dataDir, "tracker.xml");
            var log = File.Exists(file) ? XDocument.Load(file) : new XDocument(new XElement("Tracker"));
            var record = new XElement("AddSetupData", new XAttribute("Received", DateTime.Now.ToString("o")));
            foreach (var argument in op.Elements())
                foreach (var value in argument.HasElements ? argument.Elements() : new[] { argument })
                    record.Add(new XElement(value.Name.LocalName, (bool?)value.Attribute(Xsi + "nil") == true ? new XAttribute("nil", "true") : (object)value.Value));
            log.Root.Add(record);
            log.Save(file);
            return new XElement(T + "AddSetupDataResponse", new XElement(T + "AddSetupDataResult", "Record " + log.Root.Elements().Count() + " stored"));
        }
    }
}
