// Stand-in of the runbook host's SDK (Pellelix.QuickIntegrationKit): the attributes that mark
// activities, their inputs, outputs, filters and configuration. Only the members the parts use.
using System;

namespace Pellelix.QuickIntegrationKit
{
    /// <summary>Marks a class as an activity; Name is the display name the host finds it by.</summary>
    [AttributeUsage(AttributeTargets.Class)]
    public class PellelixObjectAttribute : Attribute
    {
        public PellelixObjectAttribute(string name) { Name = name; }
        public string Name { get; private set; }
        public string Description { get; set; }
        public bool ShowFilters { get; set; }
        public string LicenseKey { get; set; }
    }

    /// <summary>Marks a class whose activity watches for new data (a monitor).</summary>
    [AttributeUsage(AttributeTargets.Class)]
    public class PellelixMonitorAttribute : Attribute
    {
    }

    /// <summary>A property the host fills before the activity runs.</summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class PellelixInputAttribute : Attribute
    {
        public PellelixInputAttribute() { }
        public PellelixInputAttribute(string name) { Name = name; }
        public string Name { get; set; }
        public object Default { get; set; }
        public string Options { get; set; }
        public bool PasswordProtected { get; set; }
    }

    /// <summary>A property the host publishes after the activity ran.</summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class PellelixOutputAttribute : Attribute
    {
        public PellelixOutputAttribute() { }
        public PellelixOutputAttribute(string name) { Name = name; }
        public string Name { get; set; }
        public string Description { get; set; }
    }

    /// <summary>A published property of correlated data that the user may filter on.</summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class PellelixFilterAttribute : Attribute
    {
        public PellelixFilterAttribute() { }
        public PellelixFilterAttribute(string name) { Name = name; }
        public string Name { get; set; }
    }

    /// <summary>The method a declarative activity runs.</summary>
    [AttributeUsage(AttributeTargets.Method)]
    public class PellelixMethodAttribute : Attribute
    {
    }

    /// <summary>A class of inputs and outputs: a configuration or a row of correlated data.</summary>
    [AttributeUsage(AttributeTargets.Class)]
    public class PellelixDataAttribute : Attribute
    {
        public PellelixDataAttribute() { }
        public PellelixDataAttribute(string name) { Name = name; }
        public string Name { get; private set; }
    }

    /// <summary>The property that holds an activity's configuration.</summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class PellelixConfigurationAttribute : Attribute
    {
    }

    /// <summary>A class or property the host keeps with the activity's settings.</summary>
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Property)]
    public class PellelixSerializableAttribute : Attribute
    {
    }
}
