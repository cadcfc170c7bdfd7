using System;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects
	{
	/// <summary>
	/// The base Exception thrown for the ECPersistenceProvider
	/// </summary>
	public class  ECPersistenceProviderException: Exception
      {
	  /// <summary>
	  /// Creates an instance of this exception class.
	  /// </summary>
      /// <param name="message">The message for the exception.</param>
      public ECPersistenceProviderException (string message): base (message)
          {
          }

		/// <summary>
		/// Exception thrown if a base class is not a TypedLightweightClas
		/// </summary>
		public class NotATypedLightweightClass : ECPersistenceProviderException
			{
			/// <summary>
			/// Exception thrown if a base class is not a TypedLightweightClas
			/// </summary>
			/// <param name="baseClass">The base class.</param>
			public NotATypedLightweightClass(IECClass baseClass)
				: base(@"The base class " + baseClass.Name + " is not a TypedLightweightClass")
				{
				}
			}

		/// <summary>
		/// Exception thrown if a .NET class is not referenced in a Typed ObjectSpace
		/// </summary>
		public class CLRObjectNotReferencedInObjectSpace : ECPersistenceProviderException
			{
			/// <summary>
			/// Exception thrown if a .NET class is not referenced in a Typed ObjectSpace
			/// </summary>
			/// <param name="obj">The object.</param>
			public CLRObjectNotReferencedInObjectSpace(object obj)
				: base(@"The object " + obj.ToString() + @"is not referenced in the objectspace.")
				{
				}
			}

		/// <summary>
		/// Exception thrown if a .NET class is not referenced in a Typed ObjectSpace
		/// </summary>
		public class CLRTypeNotReferencedInObjectSpace : ECPersistenceProviderException
			{
			/// <summary>
			/// Exception thrown if a .NET class is not referenced in a Typed ObjectSpace
			/// </summary>
			/// <param name="type">The CLR type.</param>
			public CLRTypeNotReferencedInObjectSpace(Type type)
				: base(@"The type " + type.ToString() + @" is not referenced in the objectspace.")
				{
				}
			}

		/// <summary>
		/// Exception thrown if an ECClass is not referenced in an ObjectSpace
		/// </summary>
		public class ECClasseNotReferencedInObjectSpace : ECPersistenceProviderException
			{
			/// <summary>
			/// Exception thrown if an ECClass is not referenced in an ObjectSpace.
			/// </summary>
			/// <param name="ecClass">The EC class.</param>
			public ECClasseNotReferencedInObjectSpace(IECClass ecClass)
				: base(@"The ECClass " + ecClass.ToString() + @" is not referenced in the objectspace.")
				{
				}
			}

		/// <summary>
		/// Exception thrown if a persisted class has no id.
		/// </summary>
		public class CLRPersistedInstanceWithInstanceIdNotDefined : ECPersistenceProviderException
			{
			/// <summary>
			/// Exception thrown if a persisted class has no id.
			/// </summary>
			/// <param name="obj">The object.</param>
			public CLRPersistedInstanceWithInstanceIdNotDefined(object obj)
				: base(@"The object " + obj.ToString() + @" is persisted and has no id.")
				{
				}
			}

		/// <summary>
		/// Exception thrown if an ecKey is not an instance of the objectSpace.
		/// </summary>
		public class KeyNotReferencedInObjectSpace : ECPersistenceProviderException
			{
			/// <summary>
			/// Exception thrown if an ecKey is not an instance of the objectSpace.
			/// </summary>
			/// <param name="ecKey">EC key.</param>
			public KeyNotReferencedInObjectSpace(String ecKey)
				: base(@"The Key " + ecKey + @" is not referenced in ObjectSpace.")
				{
				}
			}

		/// <summary>
		/// Exception thrown if the relationship source or target is not the expected EC class.
		/// </summary>
		public class ECRelationshipSourceOrTargetTypeMismatch : ECPersistenceProviderException
			{
			/// <summary>
			/// Exception thrown if the relationship source or target is not the expected EC class.
			/// </summary>
			/// <param name="relation">The relation.</param>
			/// <param name="sourceKey">The source key.</param>
			/// <param name="targetKey">The target key.</param>
			/// <param name="baseMessage">The base message.</param>
			public ECRelationshipSourceOrTargetTypeMismatch(DirectedRelationship relation, String sourceKey, String targetKey, String baseMessage)
				: base(baseMessage + @" // " + relation + @" // " + sourceKey + @"::::" + targetKey)
				{
				}
			}

		/// <summary>
		/// Exception thrown if the base class does not match the CLR type.
		/// </summary>
		public class BaseClassMismatch : ECPersistenceProviderException
			{
			/// <summary>
			/// Exception thrown if the base class does not match the CLR type.
			/// </summary>
			/// <param name="baseClass">The base class.</param>
			/// <param name="type">The CLR type.</param>
			public BaseClassMismatch(IECClass baseClass, Type type)
				: base(@"The base class " + baseClass.Name + @" does not match the CLRType " + type.Name)
				{
				}
			}
		}
	}
