using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Objects
	{
	/// <summary>
	/// Provides EC Instances and ECSchema managed by ECConsensus
	/// </summary>
	public class ECConsensusInstanceProvider
		{
		/// <summary>
		/// The provider required by the ObjectsLib to be set by one of the Consensus tools.
		/// </summary>
		static IECConsensusInstanceProvider m_provider;
		
		/// <summary>
		/// This should be called by only one Consensus Tool.
		/// This sets the provider to that Tool which can provide the current live Consensus Objects.
		/// </summary>
		/// <param name="provider"></param>
		public static void SetProvider(IECConsensusInstanceProvider provider)
			{
			// Only one provider is held; a later call replaces the earlier one, and passing null
			// returns every accessor below to its no-provider fallback.
			m_provider = provider;
			}

		/// <summary>
		/// Gets the schema.
		/// </summary>
		/// <returns></returns>
		public static IECSchema GetSchema()
			{
			// With no provider set, callers get null rather than an exception, so they must check
			// the result before using the schema.
			if (m_provider != null)
				{
				return  m_provider.GetSchema();
				}
			return null;
			}
		
		/// <summary>
		/// Gets the ECInstances for the specified DgnElement.
		/// </summary>
		/// <param name="objectKey"></param>
		/// <returns></returns>
		public static IList<IECInstance> GetECInstances(string objectKey)
			{
			if (m_provider != null)
				{
				return  m_provider.GetECInstances(objectKey);
				}
			// An empty list is returned instead of null when no provider is set, so callers can
			// enumerate without a null check.
			return new List<IECInstance>();
			}

		/// <summary>
		/// Gets the ECRelationship instances that apply to the specified element.
		/// </summary>
		/// <param name="objectKey"></param>
		/// <returns></returns>
		public static IList<IECRelationshipInstance> GetRelationships(string objectKey)
			{
			if (m_provider != null)
				{
				return  m_provider.GetRelationships(objectKey);
				}
			// Same fallback as for instances: with no provider, this yields an empty list.
			return new List<IECRelationshipInstance>();
			}

		/// <summary>
		/// Tells the Consensus layer to retrieves (reloads) the ECInstances.
		/// </summary>
		/// <param name="cleanOnly">if set to <c>true</c> [clean only] does not reload any instances that are dirty.</param>
		public static void RetrieveECInstances(bool cleanOnly)
			{
			// With no provider, the reload request is silently dropped.
			if (m_provider != null)
				{
				m_provider.RetrieveECInstances(cleanOnly);
				}
			}

		/// <summary>
		/// Interface the tool uses to provide Consensus ECInstances
		/// </summary>
		public interface IECConsensusInstanceProvider
			{
			/// <summary>
			/// Gets the schema.
			/// </summary>
			/// <returns></returns>
			IECSchema GetSchema();
			
			/// <summary>
			/// Gets the ec instances.
			/// </summary>
			/// <param name="objectKey">The object key.</param>
			/// <returns></returns>
			IList<IECInstance> GetECInstances(string objectKey);
			
			/// <summary>
			/// Gets the relationships.
			/// </summary>
			/// <param name="objectKey">The object key.</param>
			/// <returns></returns>
			IList<IECRelationshipInstance> GetRelationships(string objectKey);
			
			/// <summary>
			/// Retrieves the ec instances.
			/// </summary>
			/// <param name="cleanOnly">if set to <c>true</c> [clean only].</param>
			void RetrieveECInstances(bool cleanOnly);
			}
		}
	}
