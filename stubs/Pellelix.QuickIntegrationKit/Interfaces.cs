// Stand-in of the runbook host's SDK (Pellelix.QuickIntegrationKit): what an activity sees of the
// host at design time and at run time. Only the members the parts call; the host runner beside
// this folder implements them.
using System;
using System.Collections;
using System.Collections.Generic;

namespace Pellelix.QuickIntegrationKit
{
    /// <summary>An activity that declares its inputs and outputs itself.</summary>
    public interface IPellelixObject
    {
        void Design(IPellelixDesigner designer);
        void Execute(IPellelixRequest request, IPellelixResponse response);
    }

    public interface IPellelixDesigner
    {
        IPellelixInput AddInput(string name);
        IPellelixOutput AddOutput(string name);
        IPellelixFilter AddFilter(string name);
        /// <summary>Declares a [PellelixData] type whose rows are published with filtering.</summary>
        void AddCorellatedData(Type type);
    }

    public interface IPellelixInput
    {
        IPellelixInput NotRequired();
        IPellelixInput WithDefaultValue(object value);
        IPellelixInput PasswordProtect();
        IPellelixInput AsBoolean();
        IPellelixInput WithBooleanBrowser();
        IPellelixInput WithComputerBrowser();
        IPellelixInput WithDateTimeBrowser();
        IPellelixInput WithFileBrowser();
        IPellelixInput WithFolderBrowser();
        IPellelixInput WithListBrowser(params object[] values);
        IPellelixInput WithListBrowser(IEnumerable values);
        IPellelixInput WithEnumBrowser(Type enumType);
    }

    public interface IPellelixOutput
    {
        IPellelixOutput AsString();
        IPellelixOutput AsNumber();
        IPellelixOutput AsDateTime();
        IPellelixOutput WithDescription(string description);
    }

    public interface IPellelixFilter
    {
        IPellelixFilter WithDateTimeBrowser();
        IPellelixFilter WithListBrowser(params object[] values);
        IPellelixFilter WithListBrowser(IEnumerable values);
        IPellelixFilter WithRelations(Relation relations);
    }

    /// <summary>The relations a filter offers; combined as flags.</summary>
    [Flags]
    public enum Relation
    {
        Equal = 1,
        NotEqual = 2,
        Contains = 4,
        StartsWith = 8,
        DoesNotStartWith = 16,
        GreaterThan = 32,
        GreaterThanOrEqual = 64,
        LessThan = 128,
        LessThanOrEqual = 256,
        EqualsNotEquals = Equal | NotEqual,
        SupportedNumericRelations = Equal | NotEqual | GreaterThan | GreaterThanOrEqual | LessThan | LessThanOrEqual,
        All = SupportedNumericRelations | Contains | StartsWith | DoesNotStartWith
    }

    public interface IRuntimeValue
    {
        string AsString();
        bool AsBoolean();
        short AsInt16();
        int AsInt32();
    }

    /// <summary>The inputs the user filled in, by name.</summary>
    public interface IRuntimeValueCollection : IEnumerable<KeyValuePair<string, IRuntimeValue>>
    {
        IRuntimeValue this[string name] { get; }
        int Count { get; }
        bool Contains(string name);
        IEnumerable<string> Names { get; }
    }

    public interface IFilterCriteria
    {
        string Name { get; }
        Relation Relation { get; }
        IRuntimeValue Value { get; }
    }

    public interface IFilterCriteriaCollection : IEnumerable<IFilterCriteria>
    {
        int Count { get; }
    }

    public interface IPellelixRequest
    {
        IRuntimeValueCollection Inputs { get; }
        IFilterCriteriaCollection Filters { get; }
    }

    public interface IPellelixResponse
    {
        void Publish(string name, object value);
        /// <summary>Publishes a dictionary's entries, or an object's [PellelixOutput] properties.</summary>
        void Publish(object data);
        void PublishRange(string name, IEnumerable values);
        IPellelixFilteredResponse WithFiltering();
        void LogErrorMessage(string message);
        void LogWarningMessage(string message);
        void LogInfoMessage(string message);
        void ReportErrorEvent(string summary, string details);
        void ReportWarningEvent(string summary, string details);
        void ReportInfoEvent(string summary, string details);
    }

    /// <summary>Publishes rows of correlated data that pass the request's filters.</summary>
    public interface IPellelixFilteredResponse
    {
        int PublishRange(IEnumerable rows);
    }
}
