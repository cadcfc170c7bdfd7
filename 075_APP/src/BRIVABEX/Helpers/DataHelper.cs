/*
 * Adds a configured DataColumn to a DataTable through four overloads that differ in how many
 * column settings they take; the first can be called as an extension on the table. Type names go
 * through Type.GetType, so they need their full form such as "System.Int32". A column name already
 * in the table makes Columns.Add throw.
 */
using System;
using System.Data;

namespace BRIVABEX.Helpers
{
	internal static class DataHelper
	{
		internal static void AddNewDataColumn(this System.Data.DataTable dt, string name, string datatype)
		{
			System.Data.DataColumn dc = new System.Data.DataColumn();
			dc.DataType = System.Type.GetType(datatype);
			dc.ColumnName = name;
			dc.AutoIncrement = false;
			dc.ReadOnly = false;
			dc.Unique = false;
			dt.Columns.Add(dc);
		}

		internal static void AddNewDataColumn(System.Data.DataTable dt, string name, string datatype, string expression)
		{
			System.Data.DataColumn newColumn = new System.Data.DataColumn();
			// This overload always makes a string column whose values the table computes from
			// expression.
			newColumn.DataType = System.Type.GetType("System.String");
			newColumn.ColumnName = name;
			newColumn.Expression = expression;
			newColumn.AutoIncrement = false;
			newColumn.Unique = false;
			dt.Columns.Add(newColumn);
		}

		internal static void AddNewDataColumn(System.Data.DataTable dt, string name, string datatype, bool auto_increment, bool read_only, bool unique)
		{
			System.Data.DataColumn dc = new System.Data.DataColumn();
			dc.DataType = System.Type.GetType(datatype);
			dc.ColumnName = name;
			dc.AutoIncrement = auto_increment;
			dc.ReadOnly = read_only;
			dc.Unique = unique;
			dt.Columns.Add(dc);
		}

		internal static void AddNewDataColumn(System.Data.DataTable dt, string name, string datatype, bool auto_increment, bool read_only, bool unique, bool allow_null, object default_value)
		{
			// The only overload that also sets AllowDBNull and DefaultValue.
			System.Data.DataColumn dc = new System.Data.DataColumn();
			dc.DataType = System.Type.GetType(datatype);
			dc.ColumnName = name;
			dc.AutoIncrement = auto_increment;
			dc.ReadOnly = read_only;
			dc.Unique = unique;
			dc.AllowDBNull = allow_null;
			dc.DefaultValue = default_value;
			dt.Columns.Add(dc);
		}
	}
}
