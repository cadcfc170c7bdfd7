using System;
using System.Data;

namespace APP.Adhocs.Methods
{
    /// <summary>
    /// Builds the tables of the owning Application's data set.
    /// </summary>
    class DataSetMethods
    {
		#region private members
		private Application App;
		#endregion

		#region constructor

		/// <summary>
		/// Leaves App null, so BuildAdhocsTable cannot be used on an instance made this way.
		/// </summary>
		internal DataSetMethods()
		{
		}

		internal DataSetMethods(Application app)
		{
			App = app;
		}
		#endregion

		#region Internal methods
		/// <summary>
		/// Call this once per data set. Adding a second table named "Adhocs" to the same set throws
		/// DuplicateNameException.
		/// </summary>
		internal void BuildAdhocsTable()
		{
			DataTable	dt				= new DataTable("Adhocs");

			string		edit_string		= "Edit";
			string		delete_string	= "Delete";

			// Construct and add data columns to the table
			AddNewDataColumn(dt, "ID",				"System.Int32",			true,			// == auto_increment
														true,			// == read_only
														true);			// == unique
			AddNewDataColumn(dt, "AdhocName",		"System.String");			// auto_increment == default: false, read_only == default: false, unique == default: false
			AddNewDataColumn(dt, "AdhocType",		"System.String");			// auto_increment == default: false, read_only == default: false, unique == default: false
			AddNewDataColumn(dt, "AdhocValue",		"System.String");			// auto_increment == default: false, read_only == default: false, unique == default: false
			// Not nullable, with a default, so every new row carries the text "Edit" without the
			// caller setting it.
			AddNewDataColumn(dt, "EditText",		"System.String",
														false,			// == auto_increment
														false,			// == read_only
														false,			// == unique
														false,			// == allow null
														edit_string);	// default value
			AddNewDataColumn(dt, "DeleteText",		"System.String",
														false,			// == auto_increment
														false,			// == read_only
														false,			// == unique
														false,			// == allow null
														delete_string);	// default value

			// The table joins the set only after all its columns are defined.
			App.AdhocsDataSet.Tables.Add(dt);
		}

		#endregion
		#region Private methods
		// Overload 1 -- columns generated with this method cannot be auto_increment or read_only or unique
		private void AddNewDataColumn(DataTable dt, string name, string datatype)
		{
			DataColumn		dc				= new DataColumn();
			dc.DataType						= System.Type.GetType(datatype);
			dc.ColumnName					= name;
			dc.AutoIncrement				= false;
			dc.ReadOnly						= false;
			dc.Unique						= false;

			dt.Columns.Add(dc);
		}

		// Overload 2 -- this method constructs a string column computed from an expression
		private void AddNewDataColumn(DataTable dt, string name, string datatype, string expression)
		{
			DataColumn		dc				= new DataColumn();
			dc.DataType						= System.Type.GetType("System.String");
			dc.ColumnName					= name;
			dc.Expression					= expression;
			dc.AutoIncrement				= false;
			dc.Unique						= false;

			dt.Columns.Add(dc);
		}


		// Overload 3
		private void AddNewDataColumn(DataTable dt, string name, string datatype, bool auto_increment, bool read_only, bool unique)
		{
			DataColumn		dc				= new DataColumn();
			dc.DataType						= System.Type.GetType(datatype);
			dc.ColumnName					= name;
			dc.AutoIncrement				= auto_increment;
			dc.ReadOnly						= read_only;
			dc.Unique						= unique;

			dt.Columns.Add(dc);
		}

		// Overload 4
		private void AddNewDataColumn(DataTable dt, string name, string datatype, bool auto_increment, bool read_only, bool unique, bool allow_null, object default_value)
		{
			DataColumn		dc				= new DataColumn();
			dc.DataType						= System.Type.GetType(datatype);
			dc.ColumnName					= name;
			dc.AutoIncrement				= auto_increment;
			dc.ReadOnly						= read_only;
			dc.Unique						= unique;
			dc.AllowDBNull					= allow_null;
			dc.DefaultValue					= default_value;

			dt.Columns.Add(dc);
		}
		#endregion
    }
}
