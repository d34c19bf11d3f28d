// Stand-in of the runbook host: does the host's part of running one activity and no more. It
// finds the activity by its display name, fills its configuration and inputs from Name=Value
// arguments, runs Design then Execute (or sets the declarative inputs, calls the [PellelixMethod]
// and reads the [PellelixOutput] properties), and keeps every published value and row.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Reflection;
using Pellelix.QuickIntegrationKit;

namespace HostRunner
{
    /// <summary>A plain message for the user: unknown activity, missing or unknown input.</summary>
    public class HostException : Exception
    {
        public HostException(string message) : base(message) { }
    }

    /// <summary>What one run published, in order, and what it logged.</summary>
    public class HostResult : IPellelixResponse, IPellelixFilteredResponse
    {
        public readonly List<KeyValuePair<string, object>> Published = new List<KeyValuePair<string, object>>();
        public readonly List<List<KeyValuePair<string, object>>> Rows = new List<List<KeyValuePair<string, object>>>();
        public readonly List<string> Log = new List<string>();
        internal List<Filter> Filters = new List<Filter>();

        /// <summary>The last value published under name, or null.</summary>
        public object this[string name]
        {
            get { return Published.LastOrDefault(p => p.Key == name).Value; }
        }

        public IEnumerable<object> All(string name)
        {
            return Published.Where(p => p.Key == name).Select(p => p.Value);
        }

        public void Publish(string name, object value)
        {
            Published.Add(new KeyValuePair<string, object>(name, value));
        }

        public void Publish(object data)
        {
            var dictionary = data as IDictionary;
            if (dictionary != null)
                foreach (DictionaryEntry entry in dictionary) Publish(entry.Key.ToString(), entry.Value);
            else
                Published.AddRange(Host.Outputs(data));
        }

        public void PublishRange(string name, IEnumerable values)
        {
            foreach (var value in values) Publish(name, value);
        }

        public IPellelixFilteredResponse WithFiltering()
        {
            return this;
        }

        public int PublishRange(IEnumerable rows)
        {
            int count = 0;
            foreach (var row in rows)
            {
                if (!Filters.All(f => f.Matches(row))) continue;
                Rows.Add(Host.Outputs(row).ToList());
                count++;
            }
            return count;
        }

        public void LogErrorMessage(string message) { Log.Add("error: " + message); }
        public void LogWarningMessage(string message) { Log.Add("warning: " + message); }
        public void LogInfoMessage(string message) { Log.Add("info: " + message); }
        public void ReportErrorEvent(string summary, string details) { Log.Add("error event: " + summary + ": " + details); }
        public void ReportWarningEvent(string summary, string details) { Log.Add("warning event: " + summary + ": " + details); }
        public void ReportInfoEvent(string summary, string details) { Log.Add("info event: " + summary + ": " + details); }

        public void Print(TextWriter output)
        {
            foreach (var line in Log) output.WriteLine("[log] " + line);
            foreach (var p in Published) output.WriteLine(p.Key + ": " + Host.Text(p.Value));
            for (int i = 0; i < Rows.Count; i++)
                foreach (var p in Rows[i]) output.WriteLine("[row " + (i + 1) + "] " + p.Key + ": " + Host.Text(p.Value));
        }
    }

    class Value : IRuntimeValue
    {
        readonly string _text;
        public Value(object value) { _text = value == null ? "" : Convert.ToString(value); }
        public string AsString() { return _text; }
        public bool AsBoolean() { return _text.Length > 0 && bool.Parse(_text); }
        public short AsInt16() { return _text.Length == 0 ? (short)0 : short.Parse(_text); }
        public int AsInt32() { return _text.Length == 0 ? 0 : int.Parse(_text); }
        public override string ToString() { return _text; }
    }

    class Inputs : Dictionary<string, IRuntimeValue>, IRuntimeValueCollection
    {
        /// <summary>An input the activity did not declare, or the user left out, reads as empty.</summary>
        public new IRuntimeValue this[string name]
        {
            get { IRuntimeValue value; return TryGetValue(name, out value) ? value : new Value(null); }
        }
        public bool Contains(string name) { return ContainsKey(name); }
        public IEnumerable<string> Names { get { return Keys.ToList(); } }
    }

    class Filter : IFilterCriteria
    {
        public string Name { get; set; }
        public Relation Relation { get; set; }
        public IRuntimeValue Value { get; set; }

        /// <summary>A row passes when its property named as this filter relates to the value.</summary>
        public bool Matches(object row)
        {
            var property = row.GetType().GetProperties().FirstOrDefault(p => Host.FilterName(p) == Name);
            if (property == null) return true;
            object actual = property.GetValue(row, null);
            string text = Host.Text(actual), wanted = Value.AsString();
            int order;
            double a, b;
            if (double.TryParse(text, out a) && double.TryParse(wanted, out b)) order = a.CompareTo(b);
            else if (actual is DateTime) order = ((DateTime)actual).CompareTo(DateTime.Parse(wanted));
            else order = string.Compare(text, wanted, StringComparison.OrdinalIgnoreCase);
            switch (Relation)
            {
                case Relation.Equal: return order == 0;
                case Relation.NotEqual: return order != 0;
                case Relation.Contains: return text.IndexOf(wanted, StringComparison.OrdinalIgnoreCase) >= 0;
                case Relation.StartsWith: return text.StartsWith(wanted, StringComparison.OrdinalIgnoreCase);
                case Relation.DoesNotStartWith: return !text.StartsWith(wanted, StringComparison.OrdinalIgnoreCase);
                case Relation.GreaterThan: return order > 0;
                case Relation.GreaterThanOrEqual: return order >= 0;
                case Relation.LessThan: return order < 0;
                default: return order <= 0;
            }
        }
    }

    class Filters : List<IFilterCriteria>, IFilterCriteriaCollection
    {
        public Filters(IEnumerable<IFilterCriteria> filters) : base(filters) { }
    }

    class Request : IPellelixRequest
    {
        public IRuntimeValueCollection Inputs { get; set; }
        public IFilterCriteriaCollection Filters { get; set; }
    }

    /// <summary>Records what Design declares: inputs with their defaults and whether they are required.</summary>
    class Designer : IPellelixDesigner
    {
        public readonly List<Declared> Inputs = new List<Declared>();
        public readonly List<string> Filters = new List<string>();

        public IPellelixInput AddInput(string name)
        {
            var input = new Declared { Name = name, Required = true };
            Inputs.Add(input);
            return input;
        }

        public IPellelixOutput AddOutput(string name) { return new Declared { Name = name }; }

        public IPellelixFilter AddFilter(string name)
        {
            Filters.Add(name);
            return new Declared { Name = name };
        }

        public void AddCorellatedData(Type type)
        {
            Filters.AddRange(type.GetProperties().Where(p => p.IsDefined(typeof(PellelixFilterAttribute), true)).Select(Host.FilterName));
        }
    }

    class Declared : IPellelixInput, IPellelixOutput, IPellelixFilter
    {
        public string Name;
        public bool Required;
        public object Default;

        public IPellelixInput NotRequired() { Required = false; return this; }
        public IPellelixInput WithDefaultValue(object value) { Default = value; return this; }
        public IPellelixInput PasswordProtect() { return this; }
        public IPellelixInput AsBoolean() { return this; }
        public IPellelixInput WithBooleanBrowser() { return this; }
        public IPellelixInput WithComputerBrowser() { return this; }
        IPellelixInput IPellelixInput.WithDateTimeBrowser() { return this; }
        public IPellelixInput WithFileBrowser() { return this; }
        public IPellelixInput WithFolderBrowser() { return this; }
        IPellelixInput IPellelixInput.WithListBrowser(params object[] values) { return this; }
        IPellelixInput IPellelixInput.WithListBrowser(IEnumerable values) { return this; }
        public IPellelixInput WithEnumBrowser(Type enumType) { return this; }
        public IPellelixOutput AsString() { return this; }
        public IPellelixOutput AsNumber() { return this; }
        public IPellelixOutput AsDateTime() { return this; }
        public IPellelixOutput WithDescription(string description) { return this; }
        IPellelixFilter IPellelixFilter.WithDateTimeBrowser() { return this; }
        IPellelixFilter IPellelixFilter.WithListBrowser(params object[] values) { return this; }
        IPellelixFilter IPellelixFilter.WithListBrowser(IEnumerable values) { return this; }
        public IPellelixFilter WithRelations(Relation relations) { return this; }
    }

    public static class Host
    {
        /// <summary>Runs the activity named displayName in assembly with Name=Value and
        /// filter:Name:Relation=Value arguments.</summary>
        public static HostResult Invoke(Assembly assembly, string displayName, params string[] arguments)
        {
            var activity = assembly.GetTypes().FirstOrDefault(t => t.GetCustomAttributes(typeof(PellelixObjectAttribute), false)
                .Cast<PellelixObjectAttribute>().Any(a => a.Name == displayName));
            if (activity == null)
                throw new HostException("No activity named \"" + displayName + "\" in " + assembly.GetName().Name + ". Activities: "
                    + string.Join(", ", assembly.GetTypes().SelectMany(t => t.GetCustomAttributes(typeof(PellelixObjectAttribute), false))
                        .Cast<PellelixObjectAttribute>().Select(a => a.Name).OrderBy(n => n)));

            var values = new Dictionary<string, string>();
            var result = new HostResult();
            foreach (var argument in arguments)
            {
                int equals = argument.IndexOf('=');
                if (equals < 1) throw new HostException("Arguments are Name=Value; \"" + argument + "\" is not.");
                string name = argument.Substring(0, equals), value = argument.Substring(equals + 1);
                if (name.StartsWith("filter:"))
                {
                    int colon = name.LastIndexOf(':');
                    result.Filters.Add(new Filter { Name = name.Substring(7, colon - 7), Value = new Value(value),
                        Relation = (Relation)Enum.Parse(typeof(Relation), name.Substring(colon + 1), true) });
                }
                else values[name] = value;
            }

            object instance = Activator.CreateInstance(activity);
            var configurations = activity.GetProperties().Where(p => p.IsDefined(typeof(PellelixConfigurationAttribute), true)).ToList();
            foreach (var property in configurations)
            {
                object configuration = property.GetValue(instance, null) ?? Activator.CreateInstance(property.PropertyType);
                Fill(configuration, values, true);
                property.SetValue(instance, configuration, null);
            }

            var pellelixObject = instance as IPellelixObject;
            if (pellelixObject != null)
            {
                var designer = new Designer();
                pellelixObject.Design(designer);
                // The host designs and runs an activity on separate instances, each given the configuration.
                object designed = instance;
                instance = Activator.CreateInstance(activity);
                foreach (var property in configurations) property.SetValue(instance, property.GetValue(designed, null), null);
                pellelixObject = (IPellelixObject)instance;
                var inputs = new Inputs();
                foreach (var input in designer.Inputs)
                {
                    string value;
                    if (values.TryGetValue(input.Name, out value)) values.Remove(input.Name);
                    // As in the host, an optional input is only sent when the user adds it, so its default does not fill it.
                    else if (input.Default != null && input.Required) value = System.Convert.ToString(input.Default);
                    else if (input.Required) throw new HostException("The input \"" + input.Name + "\" is required.");
                    else continue;
                    inputs.Add(input.Name, new Value(value));
                }
                Unknown(values, designer.Inputs.Select(i => i.Name));
                foreach (var filter in result.Filters.Where(f => !designer.Filters.Contains(f.Name)))
                    throw new HostException("No filter named \"" + filter.Name + "\". Filters: " + string.Join(", ", designer.Filters));
                pellelixObject.Execute(new Request { Inputs = inputs, Filters = new Filters(result.Filters) }, result);
            }
            else
            {
                Fill(instance, values, false);
                Unknown(values, InputsOf(activity).Select(p => InputName(p)));
                foreach (var method in activity.GetMethods().Where(m => m.IsDefined(typeof(PellelixMethodAttribute), true)))
                {
                    try { method.Invoke(instance, null); }
                    catch (TargetInvocationException e) { throw e.InnerException; }
                }
            }
            result.Published.InsertRange(0, Outputs(instance));
            return result;
        }

        static void Unknown(Dictionary<string, string> values, IEnumerable<string> known)
        {
            if (values.Count > 0)
                throw new HostException("No input named \"" + values.Keys.First() + "\". Inputs: " + string.Join(", ", known));
        }

        static IEnumerable<PropertyInfo> InputsOf(Type type)
        {
            return type.GetProperties().Where(p => p.IsDefined(typeof(PellelixInputAttribute), true));
        }

        static string InputName(PropertyInfo property)
        {
            var attribute = (PellelixInputAttribute)property.GetCustomAttributes(typeof(PellelixInputAttribute), true)[0];
            return attribute.Name ?? property.Name;
        }

        /// <summary>Sets the [PellelixInput] properties from the arguments. A configuration takes
        /// its attribute's Default where the user gave none; a declarative input that has no value
        /// of its own must be given.</summary>
        static void Fill(object target, Dictionary<string, string> values, bool configuration)
        {
            foreach (var property in InputsOf(target.GetType()))
            {
                var attribute = (PellelixInputAttribute)property.GetCustomAttributes(typeof(PellelixInputAttribute), true)[0];
                string name = InputName(property), text;
                if (values.TryGetValue(name, out text)) values.Remove(name);
                else if (configuration && attribute.Default != null) text = System.Convert.ToString(attribute.Default);
                else if (!configuration && (!property.CanRead || property.GetValue(target, null) == null))
                    throw new HostException("The input \"" + name + "\" is required.");
                else continue;
                property.SetValue(target, Convert(text, property.PropertyType), null);
            }
        }

        static object Convert(string text, Type type)
        {
            if (type == typeof(string)) return text;
            var constructor = type.GetConstructor(new[] { typeof(string) });
            if (constructor != null) return constructor.Invoke(new object[] { text });
            if (type == typeof(bool)) return text.Length > 0 && bool.Parse(text);
            return TypeDescriptor.GetConverter(type).ConvertFromInvariantString(text);
        }

        internal static string FilterName(PropertyInfo property)
        {
            var filter = property.GetCustomAttributes(typeof(PellelixFilterAttribute), true).Cast<PellelixFilterAttribute>().FirstOrDefault();
            var output = property.GetCustomAttributes(typeof(PellelixOutputAttribute), true).Cast<PellelixOutputAttribute>().FirstOrDefault();
            return filter != null && filter.Name != null ? filter.Name : output != null && output.Name != null ? output.Name : property.Name;
        }

        /// <summary>The [PellelixOutput] properties of an object, a [PellelixData] property's own outputs in its place.</summary>
        internal static IEnumerable<KeyValuePair<string, object>> Outputs(object data)
        {
            foreach (var property in data.GetType().GetProperties())
            {
                var attribute = property.GetCustomAttributes(typeof(PellelixOutputAttribute), true).Cast<PellelixOutputAttribute>().FirstOrDefault();
                if (attribute == null || !property.CanRead) continue;
                object value = property.GetValue(data, null);
                if (value != null && (value.GetType().IsDefined(typeof(PellelixDataAttribute), true)
                    || value.GetType().IsDefined(typeof(PellelixSerializableAttribute), true)))
                    foreach (var inner in Outputs(value)) yield return inner;
                else
                    yield return new KeyValuePair<string, object>(attribute.Name ?? property.Name, value);
            }
        }

        internal static string Text(object value)
        {
            return value == null ? "" : System.Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture);
        }
    }
}
