using System;
using System.Xml.Linq;
using System.Linq;
using System.Text;
using System.IO;
using Bentley.RalmeNo.Objects;
namespace Bentley.RalmeNo.Model
{
   /// <summary>
   /// Generic implementation of the embedded entity extension. 
   /// Specialized, typed versions of this class can be created by deriving a class from this one.
   /// </summary>
   /// <typeparam name="K">The specialized type for this generic class. Defines the unique key under which the embedded extension entity are stored.</typeparam>
   public class XMLEntityExtension<K> : XMLEntityExtensionBase
   {
      /// <summary>
      /// The key is the full type name of K, so two extension types with the same full name share
      /// one key.
      /// </summary>
      internal static string Key
      {
         get
         {
            return typeof(K).ToString();
         }
      }
   }

   /// <summary>
   /// An embedded entity extension that is serialized as XML code. To access the xml code use the <seealso cref="XMLEntityExtension"/> class or any of 
   /// the derived classes.
   /// </summary>
   public class XMLEntityExtensionBase
   {
      EntityExtension m_innerEntity;
      const string EXTESIONROOT_ELEMENT = "ExtensionRoot";
      const string EXTESIONID_ATTR = "id";
      XDocument m_xDoc;

      protected void Save()
      {
         StringBuilder resultStr = new StringBuilder();
         // The whole document, declaration included, is written back to the inner entity, which
         // holds the only persisted form of the extension.
         m_xDoc.Save(new StringWriter(resultStr));
         m_innerEntity.XMLFragment = resultStr.ToString();
      }

      protected XElement RootElement
      {
         get
         {
            return m_xDoc.Element(EXTESIONROOT_ELEMENT);
         }
      }

      /// <summary>
      /// Only an extension with an empty fragment gets a fresh root carrying the tag. An existing
      /// fragment is kept and the document is left unset.
      /// </summary>
      internal void Set (EntityExtension entity, string uniqueTag)
      {
         m_innerEntity = entity;
         if (String.IsNullOrEmpty(m_innerEntity.XMLFragment))
         {
            m_xDoc = new XDocument(new XElement(EXTESIONROOT_ELEMENT, new XAttribute(EXTESIONID_ATTR, uniqueTag)));
            Save();
         }
      }

      /// <summary>
      /// Loads the document from an existing fragment. With an empty fragment the document stays
      /// unset, and RootElement and Save will then fail.
      /// </summary>
      internal void Set(EntityExtension entity)
      {
         m_innerEntity = entity;
         if (!String.IsNullOrEmpty(m_innerEntity.XMLFragment))
         {
            m_xDoc = XDocument.Parse(m_innerEntity.XMLFragment);
         }
      }

      internal string Tag
      {
         get
         {
            // The tag is the id attribute of the root element, and lookups by extension type match
            // against it.
            return (string) RootElement.Attribute(EXTESIONID_ATTR);
         }
      }

      /// <summary>
      /// Parses the whole fragment on every call, and throws if the fragment is not valid XML or
      /// has no root element named ExtensionRoot.
      /// </summary>
      internal static string GetTag(string xmlFragment)
      {
         return (string)XDocument.Parse(xmlFragment).Element(EXTESIONROOT_ELEMENT).Attribute(EXTESIONID_ATTR);
      }

   }
   internal class EntityExtension
   {
      /// <summary>
      /// Like the entity's own instance ID, this is excluded from copying.
      /// </summary>
      [DoNotCopy]
      string m_instanceId;
      string m_XMLFragment;

      internal static EntityExtension Create()
      {
         return new EntityExtension();
      }

      internal void SetInstanceId (string instanceId)
      {
         m_instanceId = instanceId;
      }

      internal string InstanceId
      {
         get 
         {
            return m_instanceId;
         }
      }

      internal string XMLFragment
      {
         get
         {
            return m_XMLFragment;
         }
         set
         {
            m_XMLFragment = value;
         }
      }

      internal string Tag
      {
         get
         {
            // Evaluated on every access. A null fragment makes the parse throw, so an extension
            // must hold a fragment before it is looked up by tag.
            return XMLEntityExtensionBase.GetTag(m_XMLFragment);
         }
      }

   }
}
