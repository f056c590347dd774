// Stands in for the WMI scripting objects (wbemdisp.dll: SWbemLocator, SWbemServices, SWbemObject,
// SWbemObjectSet, SWbemObjectPath, SWbemMethod) and WScript.Network, as programs use them late-bound
// (CreateObject / GetObject), over the WMI stand-in's repository. Errors are the stand-in's
// ManagementException.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Dynamic;
using System.Linq;
using System.Management;
using System.Reflection;
using System.Runtime.InteropServices;

namespace WbemScripting
{
    [ComVisible(true), ProgId("WbemScripting.SWbemLocator")]
    public class SWbemLocator
    {
        public SWbemSecurity Security_ { get; } = new SWbemSecurity();

        /// <summary>Every server is this machine's repository; user and password are not checked.</summary>
        public SWbemServices ConnectServer(string strServer = ".", string strNamespace = "", string strUser = "", string strPassword = "",
            string strLocale = "", string strAuthority = "", int iSecurityFlags = 0, object objWbemNamedValueSet = null)
            => new SWbemServices(string.IsNullOrEmpty(strNamespace) ? ObjPath.DefaultNs : strNamespace);
    }

    public class SWbemSecurity
    {
        public int AuthenticationLevel { get; set; }
        public int ImpersonationLevel { get; set; } = 3;
    }

    [ComVisible(true), ProgId("WScript.Network")]
    public class WshNetwork
    {
        public string ComputerName => Environment.MachineName;
    }

    /// <summary>A connection to one namespace.</summary>
    public class SWbemServices
    {
        readonly string ns;

        internal SWbemServices(string ns)
        {
            this.ns = ObjPath.NormNs(ns);
            if (!Repo.NamespaceExists(this.ns)) throw Err.InvalidNamespace(this.ns);
        }

        public SWbemObjectSet ExecQuery(string strQuery, string strQueryLanguage = "WQL", int iFlags = 16, object objWbemNamedValueSet = null)
            => new SWbemObjectSet(Wql.Run(ns, strQuery));

        public SWbemObjectSet InstancesOf(string strClass, int iFlags = 16, object objWbemNamedValueSet = null)
            => new SWbemObjectSet(Repo.Instances(ns, strClass));

        /// <summary>The classes of the namespace (the repository keeps no class hierarchy).</summary>
        public SWbemObjectSet SubclassesOf(string strSuperclass = "", int iFlags = 16, object objWbemNamedValueSet = null)
            => new SWbemObjectSet(Repo.ClassNames(ns).Select(n => Repo.GetClass(ns, n)).Where(c => c != null));

        /// <summary>A class ("Class") or an instance ("Class.Key='v'").</summary>
        public SWbemObject Get(string strObjectPath = "", int iFlags = 0, object objWbemNamedValueSet = null)
        {
            if (string.IsNullOrEmpty(strObjectPath)) return new SWbemObject(new WmiObj { Namespace = ns, IsClass = true });
            var p = ObjPath.Parse(strObjectPath, ns);
            return new SWbemObject(p.IsInstance ? Repo.GetInstance(p.Namespace, p.ClassName, p.Keys).Clone() : Repo.RequireClass(p.Namespace, p.ClassName));
        }

        public SWbemObject ExecMethod(string strObjectPath, string strMethodName, object objWbemInParams = null, int iFlags = 0, object objWbemNamedValueSet = null)
        {
            var p = ObjPath.Parse(strObjectPath, ns);
            var target = p.IsInstance ? Repo.GetInstance(p.Namespace, p.ClassName, p.Keys) : null;
            return new SWbemObject(Behaviours.Invoke(p.Namespace, p.ClassName, strMethodName, target, (objWbemInParams as SWbemObject)?.Obj));
        }
    }

    public class SWbemObjectSet : IEnumerable
    {
        readonly List<SWbemObject> items;
        internal SWbemObjectSet(IEnumerable<WmiObj> objs) { items = objs.Select(o => new SWbemObject(o)).ToList(); }
        public int Count => items.Count;
        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }

    public class SWbemObjectPath
    {
        readonly WmiObj obj;
        internal SWbemObjectPath(WmiObj obj) { this.obj = obj; }
        public string Path => obj.FullPath;
        public string RelPath => obj.RelPath;
        public string Class => obj.ClassName;
        public string Namespace => obj.Namespace;
        public string Server => Environment.MachineName;
        public override string ToString() => Path;
    }

    public class SWbemMethodSet
    {
        readonly WmiObj obj;
        internal SWbemMethodSet(WmiObj obj) { this.obj = obj; }
        public SWbemMethod this[string strName] => new SWbemMethod(obj, strName);
    }

    public class SWbemMethod
    {
        internal SWbemMethod(WmiObj obj, string name)
        {
            Name = name;
            var p = Behaviours.InParams(obj.Namespace, obj.ClassName, name);
            p.IsClass = true;
            InParameters = new SWbemObject(p);
        }
        public string Name { get; }
        public SWbemObject InParameters { get; }
    }

    /// <summary>A class, an instance or an embedded object; its properties are read and set by name in any case.</summary>
    public class SWbemObject : DynamicObject
    {
        internal WmiObj Obj;
        internal SWbemObject(WmiObj obj) { Obj = obj; }

        static object Out(object v)
        {
            if (v is WmiObj o) return new SWbemObject(o);
            if (v is WmiObj[] oa) return oa.Select(x => x == null ? null : new SWbemObject(x)).ToArray();
            if (v is Array a) return a.Clone();
            return v;
        }

        static object In(object v)
        {
            if (v is SWbemObject o) return o.Obj;
            if (v is object[] oa && oa.Length > 0 && oa.All(x => x is SWbemObject)) return oa.Select(x => ((SWbemObject)x).Obj).ToArray();
            return v;
        }

        public SWbemObjectPath Path_ => new SWbemObjectPath(Obj);
        public SWbemMethodSet Methods_ => new SWbemMethodSet(Obj);

        public SWbemObjectPath Put_(int iFlags = 0, object objWbemNamedValueSet = null)
        {
            if (Obj.IsClass) Repo.PutClass(Obj);
            else Obj = Repo.PutInstance(Obj).Clone();
            return Path_;
        }

        public void Delete_(int iFlags = 0, object objWbemNamedValueSet = null)
        {
            if (Obj.IsClass) Repo.DeleteClass(Obj.Namespace, Obj.ClassName);
            else Repo.DeleteInstance(Obj.Namespace, Obj.ClassName, Obj.KeyValues());
        }

        public SWbemObject SpawnInstance_(int iFlags = 0)
        {
            var o = Obj.Spawn();
            o.Namespace = Obj.Namespace;
            return new SWbemObject(o);
        }

        static readonly string[] Members = { "Path_", "Methods_", "Put_", "Delete_", "SpawnInstance_" };
        static string Member(string name) => Members.FirstOrDefault(m => string.Equals(m, name, StringComparison.OrdinalIgnoreCase));

        public override bool TryGetMember(GetMemberBinder binder, out object result)
        {
            var m = Member(binder.Name);
            if (m == "Path_") result = Path_;
            else if (m == "Methods_") result = Methods_;
            else if (m != null) return TryInvokeMember(null, m, new object[0], out result);
            else result = Out((Obj.Find(binder.Name) ?? throw Err.NotFound(Obj.Namespace)).Value);
            return true;
        }

        public override bool TrySetMember(SetMemberBinder binder, object value)
        {
            Obj.Set(binder.Name, In(value));
            return true;
        }

        public override bool TryInvokeMember(InvokeMemberBinder binder, object[] args, out object result)
            => TryInvokeMember(binder, binder.Name, args, out result);

        bool TryInvokeMember(InvokeMemberBinder binder, string name, object[] args, out object result)
        {
            var m = Member(name);
            if (m == null && args.Length == 0) return TryGetMember(new Getter(name), out result);
            if (m == null) { result = null; return false; }
            if (m == "Methods_" && args.Length == 1) { result = Methods_[Convert.ToString(args[0])]; return true; }
            var mi = GetType().GetMethod(m) ?? GetType().GetProperty(m).GetGetMethod();
            var ps = mi.GetParameters();
            var call = ps.Select((p, i) => i < args.Length && args[i] != Missing.Value && args[i] != null ? args[i] : p.DefaultValue).ToArray();
            try { result = mi.Invoke(this, call); }
            catch (TargetInvocationException e) { throw e.InnerException; }
            return true;
        }

        sealed class Getter : GetMemberBinder
        {
            public Getter(string name) : base(name, true) { }
            public override DynamicMetaObject FallbackGetMember(DynamicMetaObject target, DynamicMetaObject errorSuggestion) => throw new NotSupportedException();
        }

        public override IEnumerable<string> GetDynamicMemberNames() => Obj.Props.Select(p => p.Name).Concat(Members);
    }
}
