/*
 * Loads an XML settings document from the assembly folder and answers lookups over its PayItems,
 * Category and PayItem hierarchy. LoadSettingsDocument must run first; until then Doc is null and
 * the lookups that read it return null. Each lookup turns any failure into a null result instead
 * of throwing, so callers check for null. Such failures include a null argument, an out-of-range
 * index or an XPath error. Category and pay item indexes are positions in document order.
 */
namespace APP
{
	using System;
	using System.Xml;
	using System.Windows.Forms;
	using BRIVABEX.Helpers;

	internal class ApplicationSettings
	{
		internal Application	App;
		internal XmlDocument	Doc;
		internal string			DocPath = "";

		internal ApplicationSettings(Application app)
		{
			App = app;
			// The file name is appended with its own backslash, so a folder path that already ends
			// in one yields a doubled separator.
			DocPath = App.AssemblyFolderPath + @"\Peltelin.Signals.xml";
		}

		internal void LoadSettingsDocument()
		{
			try 
			{
				// Doc is replaced before Load, so after a failed load it holds this new document
				// rather than the previous one; the error is shown to the user and not rethrown.
				Doc = new XmlDocument();
				Doc.Load(DocPath);
			}
			catch (Exception ex)
			{
				string message = "Exception ocurred when trying to load settings document:\n\n";
				message += ex.Message;
				MessageBox.Show(message);
			}
		}

		internal XmlNodeList GetCategoryNodes()
		{
			XmlNodeList node_list = null;

			try
			{
				if (Doc == null)
				{
					// Throwing only routes control to the catch, so a missing document returns
					// null.
					throw new Exception();
				}

				// Absolute path: only Category elements directly under a root PayItems element are
				// matched.
				string xpath = @"/PayItems/Category";
				node_list = Doc.SelectNodes(xpath);
			}
			catch
			{
				node_list = null;
			}

			return node_list;
		}

		internal XmlNode GetCategoryNode(int category_index)
		{
			XmlNode node = null;

			try
			{
				XmlNodeList node_list = this.GetCategoryNodes();
				if (node_list == null)
				{
					throw new Exception();
				}

				// With three categories, indexes 0 to 2 return a node, while 3 or -1 return null.
				if ((category_index < 0) || (category_index >= node_list.Count))
				{
					throw new Exception();
				}

				node = node_list[category_index];
			}
			catch
			{
				node = null;
			}

			return node;
		}

		internal string GetCellLibraryName(XmlNode category_node)
		{
			// category_node is passed straight to XmlHelper with no null check here.
			return XmlHelper.GetAttributeValue(category_node, "library");
		}

		internal XmlNodeList GetPayItemNodes(XmlNode category_node)
		{
			XmlNodeList node_list = null;

			try
			{
				if (category_node == null)
				{
					throw new Exception();
				}

				// Relative path: only direct PayItem children of this category are matched.
				string xpath = @"./PayItem";
				node_list = category_node.SelectNodes(xpath);
			}
			catch
			{
				node_list = null;
			}

			return node_list;
		}

		internal XmlNode GetPayItemNode(string payitem_id)
		{
			XmlNode node = null;

			try
			{
				if (this.Doc == null)
				{
					throw new Exception();
				}

				// Returns the first PayItem, in document order, whose tag attribute equals
				// payitem_id; ToXPathLiteral quotes the value so quotes inside it keep the
				// expression valid.
				string xpath = @"/PayItems/Category/PayItem[@tag=" + ToXPathLiteral(payitem_id) + @"]";
				node = this.Doc.SelectSingleNode(xpath);
			}
			catch
			{
				node = null;
			}

			return node;
		}

		internal XmlNode GetPayItemNode(XmlNode category_node, int payitem_index)
		{
			XmlNode node = null;

			try
			{
				XmlNodeList node_list = this.GetPayItemNodes(category_node);
				if (node_list == null)
				{
					throw new Exception();
				}

				if ((payitem_index < 0) || (payitem_index >= node_list.Count))
				{
					throw new Exception();
				}

				node = node_list[payitem_index];
			}
			catch
			{
				node = null;
			}

			return node;
		}

		internal XmlNodeList GetPayItemControlNodes(XmlNode payitem_node)
		{
			XmlNodeList node_list = null;

			try
			{
				if (payitem_node == null)
				{
					throw new Exception();
				}

				// ChildNodes includes every child node, not only elements.
				node_list = payitem_node.ChildNodes;
			}
			catch
			{
				node_list = null;
			}

			return node_list;
		}

		/// <summary>
		/// Null becomes ''. The value abc becomes 'abc', and it's becomes "it's". A value with both
		/// quote kinds, such as a'b"c, becomes concat('a',"'",'b"c').
		/// </summary>
		private static string ToXPathLiteral(string value)
		{
			if (value == null)
			{
				value = "";
			}

			if (value.IndexOf('\'') < 0)
			{
				return "'" + value + "'";
			}

			if (value.IndexOf('"') < 0)
			{
				return "\"" + value + "\"";
			}

			return "concat('" + value.Replace("'", "',\"'\",'") + "')";
		}

	}
}
