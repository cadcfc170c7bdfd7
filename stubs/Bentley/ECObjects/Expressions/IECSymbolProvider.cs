// Stand-in for the host's expression symbol provider contracts (Bentley.ECObjects.Expressions: IECSymbolProvider,
// IExpressionBuilderPublisher, IValidateSymbolForIntellisense, GetThisInstanceContext), for 019's symbol providers.
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Xml;
using Bentley.ECObjects.Instance;

namespace Bentley.ECObjects.Expressions
{
    /// <summary>The instance an expression is evaluated for.</summary>
    public delegate IECInstance GetThisInstanceContext();

    public interface IECSymbolProvider
    {
        string Name { get; }

        /// <summary>Adds the provider's symbols to the context when requiredSymbolSets (null: all) asks for them.</summary>
        void PublishSymbols(ref ECContext currentContext, object contextObject, StringCollection requiredSymbolSets);

        void SymbolUsageComplete(StringCollection contextStrings);

        bool ProvidesSymbol(string symbol);
    }

    /// <summary>A provider that documents its symbols for the expression builder.</summary>
    public interface IExpressionBuilderPublisher
    {
        void DocumentSymbols(XmlTextWriter writer);
    }

    /// <summary>A provider deciding which of its method symbols intellisense shows.</summary>
    public interface IValidateSymbolForIntellisense
    {
        bool CanShowMethodSymbol(ECContext context, MethodSymbol method, string accessor);
    }
}
