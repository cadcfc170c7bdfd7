/*
 * Untyped value access with its CLR type, plus a generic form adding a typed Value.
 */
using System;

namespace Bentley.RalmeNo.Objects
    {
    public interface IValueProvider<ValueT> : IValueProvider
        {
        ValueT Value { set; get; }
        }

    public interface IValueProvider
        {
        System.Type ValueClrType { get; }

        object ValueAsObject { get; set; }
        }
    }
