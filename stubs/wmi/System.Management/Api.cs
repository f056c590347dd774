// Stands in for the public WMI client API of the .NET Framework's System.Management (the members the
// programs call), answering from the file repository (Repository.cs, Wql.cs, Behaviours.cs).
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;

namespace System.Management
{
    public enum CimType
    {
        None = 0, SInt8 = 16, UInt8 = 17, SInt16 = 2, UInt16 = 18, SInt32 = 3, UInt32 = 19, SInt64 = 20, UInt64 = 21,
        Real32 = 4, Real64 = 5, Boolean = 11, String = 8, DateTime = 101, Reference = 102, Char16 = 103, Object = 13,
    }

    public enum ManagementStatus
    {
        Failed = unchecked((int)0x80041001), NotFound = unchecked((int)0x80041002), TypeMismatch = unchecked((int)0x80041005),
        InvalidNamespace = unchecked((int)0x8004100E),
        InvalidClass = unchecked((int)0x80041010), InvalidQuery = unchecked((int)0x80041017),
        InvalidObjectPath = unchecked((int)0x8004103A),
    }

    public class ManagementException : SystemException
    {
        readonly ManagementBaseObject info;
        readonly ManagementStatus code;

        internal ManagementException(string message, ManagementStatus code, string ns) : base(message)
        {
            this.code = code;
            info = new ManagementBaseObject(new WmiObj { ClassName = "__ExtendedStatus", Namespace = ObjPath.NormNs(ns) ?? ObjPath.DefaultNs });
        }

        public ManagementStatus ErrorCode => code;
        public ManagementBaseObject ErrorInformation => info;
    }

    public abstract class ManagementOptions
    {
        public TimeSpan Timeout { get; set; } = TimeSpan.MaxValue;
    }

    public class EnumerationOptions : ManagementOptions { }

    public class ObjectGetOptions : ManagementOptions { }

    public class InvokeMethodOptions : ManagementOptions { }

    public class ManagementPath
    {
        string path;

        public ManagementPath() { path = ""; }
        public ManagementPath(string path) { this.path = path ?? ""; }

        public string Path => path;
        internal ObjPath Parsed(string defaultNs = null) => ObjPath.Parse(path, defaultNs);
        public string NamespacePath
        {
            get
            {
                var p = Parsed();
                if (string.IsNullOrEmpty(path)) return "";
                return (p.Server != null ? @"\\" + p.Server + @"\" : "") + p.Namespace;
            }
        }
        public override string ToString() => path;
    }

    public class ManagementScope
    {
        public ManagementScope() : this(@"root\cimv2") { }
        public ManagementScope(string path) { Path = new ManagementPath(path); }

        public ManagementPath Path { get; }
        internal string Ns => string.IsNullOrEmpty(Path?.Path) ? ObjPath.DefaultNs : ObjPath.NormNs(Path.Path);
        public void Connect() => Repo.RequireNs(Ns);
    }

    public abstract class ManagementQuery
    {
        public virtual string QueryString { get; set; } = "";
    }

    public class ObjectQuery : ManagementQuery
    {
        public ObjectQuery() { }
        public ObjectQuery(string query) { QueryString = query; }
    }

    public class WqlObjectQuery : ObjectQuery
    {
        public WqlObjectQuery(string query) : base(query) { }
    }

    public class QualifierDataCollection
    {
        readonly WmiProp prop;
        internal QualifierDataCollection(WmiProp prop) { this.prop = prop; }

        public virtual void Add(string qualifierName, object qualifierValue)
        {
            if (string.Equals(qualifierName, "Key", StringComparison.OrdinalIgnoreCase)) prop.Key = Convert.ToBoolean(qualifierValue, CultureInfo.InvariantCulture);
        }
    }

    public class PropertyData
    {
        readonly WmiProp prop;
        internal PropertyData(WmiProp prop) { this.prop = prop; }
        public string Name => prop.Name;
        public CimType Type => prop.Type;
        public object Value { get => Cim.Out(prop.Value); set => prop.Value = Cim.Convert(value, prop.Type, prop.IsArray); }
        public QualifierDataCollection Qualifiers => new QualifierDataCollection(prop);
    }

    public class PropertyDataCollection : IEnumerable
    {
        readonly ManagementBaseObject owner;
        internal PropertyDataCollection(ManagementBaseObject owner) { this.owner = owner; }

        List<PropertyData> All() => owner.Data.Props.Select(p => new PropertyData(p)).ToList();
        public int Count => owner.Data.Props.Count;
        public virtual PropertyData this[string propertyName] => new PropertyData(owner.Data.Find(propertyName) ?? throw Err.NotFound(owner.Data.Namespace));

        public void Add(string propertyName, CimType propertyType, bool isArray) => owner.Data.Add(propertyName, propertyType, isArray, null);
        public void Add(string propertyName, object propertyValue, CimType propertyType)
            => owner.Data.Add(propertyName, propertyType, propertyValue is Array && !(propertyValue is string), propertyValue);
        public virtual void Remove(string propertyName)
        {
            var p = owner.Data.Find(propertyName) ?? throw Err.NotFound(owner.Data.Namespace);
            owner.Data.Props.Remove(p);
        }

        public PropertyDataEnumerator GetEnumerator() => new PropertyDataEnumerator(All());
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();

        public class PropertyDataEnumerator : IEnumerator
        {
            readonly List<PropertyData> items; int i = -1;
            internal PropertyDataEnumerator(List<PropertyData> items) { this.items = items; }
            public PropertyData Current => items[i];
            object IEnumerator.Current => Current;
            public bool MoveNext() => ++i < items.Count;
            public void Reset() => i = -1;
        }
    }

    public class ManagementBaseObject : Component
    {
        internal WmiObj data;
        internal ManagementBaseObject(WmiObj data) { this.data = data; }

        internal virtual WmiObj Data => data;

        public virtual PropertyDataCollection Properties => new PropertyDataCollection(this);

        public object this[string propertyName]
        {
            get
            {
                var d = Data;
                if (propertyName != null && propertyName.StartsWith("__")) return Wql.Value(d, propertyName);
                var p = d.Find(propertyName) ?? throw Err.NotFound(d.Namespace);
                return Cim.Out(p.Value);
            }
            set
            {
                var d = Data;
                if (string.Equals(propertyName, "__class", StringComparison.OrdinalIgnoreCase)) { d.ClassName = (string)value; return; }
                d.Set(propertyName, value);
            }
        }

        public virtual ManagementPath ClassPath
        {
            get
            {
                var d = Data;
                return new ManagementPath(@"\\" + Environment.MachineName + @"\" + (d.Namespace ?? ObjPath.DefaultNs) + ":" + d.ClassName);
            }
        }
    }

    public class ManagementObject : ManagementBaseObject
    {
        internal string ns;           // namespace this object lives in
        internal ObjPath target;      // what an unbound object names (class or instance path)
        internal string pathText;     // its path as reported; "" for a new instance
        internal bool bound;

        public ManagementObject() : base(new WmiObj { Namespace = ObjPath.DefaultNs }) { ns = ObjPath.DefaultNs; bound = true; pathText = ""; }
        public ManagementObject(string path) : this(null, new ManagementPath(path)) { }


        internal ManagementObject(WmiObj stored, string ns) : base(stored)
        {
            this.ns = ns ?? stored.Namespace; bound = true;
            pathText = stored.FullPath;
        }

        /// <summary>Names a class or an instance without reading it yet (read on first use).</summary>
        internal ManagementObject(ManagementScope scope, ManagementPath path) : base(null)
        {
            string scopeNs = scope?.Ns ?? ObjPath.DefaultNs;
            var text = path?.Path ?? "";
            target = ObjPath.Parse(text, scopeNs);
            if (!text.Contains(":") && !text.StartsWith(@"\\")) target.Namespace = scopeNs;
            ns = target.Namespace;
            pathText = target.ClassName == null ? "" : target.Format();
            if (target.ClassName == null)
            {   // an empty path: a new class definition in the scope
                data = new WmiObj { Namespace = ns, IsClass = true };
                bound = true;
            }
            else { data = null; bound = false; }
        }

        internal override WmiObj Data { get { if (!bound) Get(); return data; } }

        internal bool IsClassObject => this is ManagementClass;

        public void Get()
        {
            if (target?.ClassName == null) { bound = true; return; }
            if (IsClassObject || !target.IsInstance) data = Repo.RequireClass(ns, target.ClassName);
            else data = Repo.GetInstance(ns, target.ClassName, target.Keys);
            bound = true;
            pathText = data.FullPath;
        }

        public virtual ManagementPath Path => new ManagementPath(pathText ?? "");

        public ManagementPath Put()
        {
            var d = Data;
            if (d.IsClass)
            {
                d.Namespace = ns;
                Repo.PutClass(d);
            }
            else
            {
                d.Namespace = ns;
                var stored = Repo.PutInstance(d);
                foreach (var p in stored.Props) { var mine = d.Find(p.Name); if (mine != null) mine.Value = Cim.CloneValue(p.Value); }
                d.ClassName = stored.ClassName ?? d.ClassName;
            }
            pathText = d.FullPath;
            return new ManagementPath(pathText);
        }

        public void Delete()
        {
            if (!bound && target != null)
            {
                if (IsClassObject || !target.IsInstance) Repo.DeleteClass(ns, target.ClassName);
                else Repo.DeleteInstance(ns, target.ClassName, target.Keys);
                return;
            }
            if (data.IsClass) Repo.DeleteClass(ns, data.ClassName);
            else Repo.DeleteInstance(ns, data.ClassName, data.KeyValues());
        }

        string MethodClass() => bound ? data.ClassName : target?.ClassName;

        WmiObj MethodTarget()
        {
            if (IsClassObject || (!bound && target != null && !target.IsInstance))
            {
                if (!bound) Get();   // the class must exist
                return null;
            }
            return Data;
        }

        public ManagementBaseObject GetMethodParameters(string methodName)
        {
            if (!bound && IsClassObject) Get();
            return new ManagementBaseObject(Behaviours.InParams(ns, MethodClass(), methodName));
        }

        public ManagementBaseObject InvokeMethod(string methodName, ManagementBaseObject inParameters, InvokeMethodOptions options)
        {
            var t = MethodTarget();
            return new ManagementBaseObject(Behaviours.Invoke(ns, MethodClass(), methodName, t, inParameters?.Data));
        }

        public object InvokeMethod(string methodName, object[] args)
        {
            var t = MethodTarget();
            var m = Behaviours.Method(ns, MethodClass(), methodName);
            var inp = Behaviours.InParams(ns, MethodClass(), methodName);
            for (int i = 0; i < m.Params.Length; i++)
                if (m.Params[i].In && args != null && i < args.Length && args[i] != null) inp.Set(m.Params[i].Name, args[i]);
            var outp = Behaviours.Invoke(ns, MethodClass(), methodName, t, inp);
            for (int i = 0; i < m.Params.Length; i++)
                if (!m.Params[i].In && args != null && i < args.Length) args[i] = Cim.Out(outp.Get(m.Params[i].Name));
            return outp.Get(m.ReturnName);
        }

        public override string ToString() => Path.ToString();
    }

    public class ManagementClass : ManagementObject
    {
        public ManagementClass(string path) : base(null, new ManagementPath(path)) { }
        public ManagementClass(string scope, string path, ObjectGetOptions options) : base(new ManagementScope(scope), new ManagementPath(path)) { }
        public ManagementClass(ManagementScope scope, ManagementPath path, ObjectGetOptions options) : base(scope, path) { }
        internal ManagementClass(WmiObj def, string ns) : base(def, ns) { }

        public ManagementObjectCollection GetInstances() => GetInstances(null);

        public ManagementObjectCollection GetInstances(EnumerationOptions options)
        {
            var cls = bound ? Data.ClassName : target?.ClassName;
            if (cls == null) throw Err.NotFound(ns);
            return new ManagementObjectCollection(Repo.Instances(ns, cls).Select(i => (ManagementBaseObject)new ManagementObject(i, ns)).ToList());
        }

        public ManagementObject CreateInstance()
        {
            var o = new ManagementObject(Data.Spawn(), ns);
            o.pathText = "";
            return o;
        }
    }

    public class ManagementObjectCollection : IEnumerable, IDisposable
    {
        readonly List<ManagementBaseObject> items;
        internal ManagementObjectCollection(List<ManagementBaseObject> items) { this.items = items; }

        public int Count => items.Count;
        public void Dispose() { }
        public ManagementObjectEnumerator GetEnumerator() => new ManagementObjectEnumerator(items);
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();

        public class ManagementObjectEnumerator : IEnumerator, IDisposable
        {
            readonly List<ManagementBaseObject> items; int i = -1;
            internal ManagementObjectEnumerator(List<ManagementBaseObject> items) { this.items = items; }
            public ManagementBaseObject Current => items[i];
            object IEnumerator.Current => Current;
            public bool MoveNext() => ++i < items.Count;
            public void Reset() => i = -1;
            public void Dispose() { }
        }
    }

    public class ManagementObjectSearcher : Component
    {
        public ManagementObjectSearcher() : this(new ManagementScope(), new ObjectQuery(), null) { }
        public ManagementObjectSearcher(ManagementScope scope, ObjectQuery query) : this(scope, query, null) { }
        public ManagementObjectSearcher(ManagementScope scope, ObjectQuery query, EnumerationOptions options)
        {
            Scope = scope; Query = query;
        }

        public ManagementScope Scope { get; }
        public ObjectQuery Query { get; }

        public ManagementObjectCollection Get()
        {
            var ns = Scope.Ns;
            return new ManagementObjectCollection(Wql.Run(ns, Query.QueryString)
                .Select(o => o.IsClass ? new ManagementClass(o, ns) : (ManagementBaseObject)new ManagementObject(o, ns)).ToList());
        }
    }

    public sealed class ManagementDateTimeConverter
    {
        ManagementDateTimeConverter() { }

        /// <summary>yyyymmddHHMMSS.mmmmmmsUUU (UUU: offset from UTC in minutes), as the framework writes it.</summary>
        public static string ToDmtfDateTime(DateTime date)
        {
            var inv = CultureInfo.InvariantCulture;
            TimeSpan off = TimeZone.CurrentTimeZone.GetUtcOffset(date);
            long mins = off.Ticks / TimeSpan.TicksPerMinute;
            string utc;
            if (Math.Abs(mins) > 999) { date = date.ToUniversalTime(); utc = "+000"; }
            else utc = (off.Ticks >= 0 ? "+" : "-") + Math.Abs(mins).ToString(inv).PadLeft(3, '0');
            var whole = new DateTime(date.Year, date.Month, date.Day, date.Hour, date.Minute, date.Second, 0);
            var micro = ((date.Ticks - whole.Ticks) * 1000 / TimeSpan.TicksPerMillisecond).ToString(inv);
            if (micro.Length > 6) micro = micro.Substring(0, 6);
            return date.ToString("yyyyMMddHHmmss", inv) + "." + micro.PadLeft(6, '0') + utc;
        }

        /// <summary>The local DateTime of a DMTF date.</summary>
        public static DateTime ToDateTime(string dmtfDate)
        {
            if (dmtfDate.Length != 25) throw new ArgumentOutOfRangeException(nameof(dmtfDate));
            int Field(int at, int len) => int.Parse(dmtfDate.Substring(at, len), NumberStyles.None, CultureInfo.InvariantCulture);
            try
            {
                var dt = new DateTime(Field(0, 4), Field(4, 2), Field(6, 2), Field(8, 2), Field(10, 2), Field(12, 2), 0, DateTimeKind.Local).AddTicks(Field(15, 6) * 10L);
                int utc = Field(22, 3) * (dmtfDate[21] == '-' ? -1 : 1);
                long local = TimeZone.CurrentTimeZone.GetUtcOffset(dt).Ticks / TimeSpan.TicksPerMinute;
                return dt.AddMinutes(local - utc);
            }
            catch (FormatException) { throw new ArgumentOutOfRangeException(nameof(dmtfDate)); }
        }
    }
}
