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
        public SWbemServices ConnectServer(string strServer, string strNamespace, string strUser, string strPassword)
            => new SWbemServices(strNamespace);
    }

    public class SWbemSecurity
    {
        public int AuthenticationLevel { get; set; }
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

        public SWbemObjectSet ExecQuery(string strQuery, string strQueryLanguage = "WQL", int iFlags = 16)
            => new SWbemObjectSet(Wql.Run(ns, strQuery));

        public SWbemObjectSet InstancesOf(string strClass)
            => new SWbemObjectSet(Repo.Instances(ns, strClass));

        /// <summary>The classes of the namespace (the repository keeps no class hierarchy).</summary>
        public SWbemObjectSet SubclassesOf()
            => new SWbemObjectSet(Repo.ClassNames(ns).Select(n => Repo.GetClass(ns, n)).Where(c => c != null));

        /// <summary>A class ("Class") or an instance ("Class.Key='v'").</summary>
        public SWbemObject Get(string strObjectPath)
        {
            var p = ObjPath.Parse(strObjectPath, ns);
            return new SWbemObject(p.IsInstance ? Repo.GetInstance(p.Namespace, p.ClassName, p.Keys).Clone() : Repo.RequireClass(p.Namespace, p.ClassName));
        }

        /// <summary>A static method of a class ("Class").</summary>
        public SWbemObject ExecMethod(string strObjectPath, string strMethodName, object objWbemInParams)
            => new SWbemObject(Behaviours.Invoke(ns, strObjectPath, strMethodName, null, ((SWbemObject)objWbemInParams).Obj));
    }

    public class SWbemObjectSet : IEnumerable
    {
        readonly List<SWbemObject> items;
        internal SWbemObjectSet(IEnumerable<WmiObj> objs) { items = objs.Select(o => new SWbemObject(o)).ToList(); }
        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }

    public class SWbemObjectPath
    {
        readonly WmiObj obj;
        internal SWbemObjectPath(WmiObj obj) { this.obj = obj; }
        public string Path => obj.FullPath;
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
            var p = Behaviours.InParams(obj.Namespace, obj.ClassName, name);
            p.IsClass = true;
            InParameters = new SWbemObject(p);
        }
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

        public SWbemObjectPath Path_ => new SWbemObjectPath(Obj);
        public SWbemMethodSet Methods_ => new SWbemMethodSet(Obj);

        public SWbemObjectPath Put_()
        {
            if (Obj.IsClass) Repo.PutClass(Obj);
            else Obj = Repo.PutInstance(Obj).Clone();
            return Path_;
        }

        public void Delete_()
        {
            if (Obj.IsClass) Repo.DeleteClass(Obj.Namespace, Obj.ClassName);
            else Repo.DeleteInstance(Obj.Namespace, Obj.ClassName, Obj.KeyValues());
        }

        public SWbemObject SpawnInstance_()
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
            Obj.Set(binder.Name, value);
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
            try { result = mi.Invoke(this, null); }
            catch (TargetInvocationException e) { throw e.InnerException; }
            return true;
        }

        sealed class Getter : GetMemberBinder
        {
            public Getter(string name) : base(name, true) { }
            public override DynamicMetaObject FallbackGetMember(DynamicMetaObject target, DynamicMetaObject errorSuggestion) => throw new NotSupportedException();
        }
    }
}
