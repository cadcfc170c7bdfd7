using System;
using System.Collections.Generic;
using Bentley.Collections;

namespace Bentley.RalmeNo.Geometry.Services
{
    /// <summary>
    /// Object for holding the information for a geometry model
    /// </summary>
    public abstract class GeometryModel
    {
        /// <summary>
        /// Gets the name of just model
        /// </summary>
        public abstract string Name { get; }

        /// <summary>
        /// Gets or sets the conversion factor for model coordinates to master geometry unit
        /// </summary>
        public abstract double MasterToMeterConversion { get; set; }

        /// <summary>
        /// Gets or sets the conversion factor for master geometry units to model coordinates 
        /// </summary>
        public abstract double MeterToMasterConversion { get; set; }

        /// <summary>
        /// Gets a model unique name string for a geometric entity
        /// </summary>
        /// <param name="name">The name of the entity within the model</param>
        /// <param name="type">The type of the geometric entity</param>
        /// <returns>A name that is guaranteed to be unique within the model or an empty string if no such object exists</returns>
        public abstract string GetApplicationIdentifyingName(string name, GeometricEntityType type);

        /// <summary>
        /// Gets a entity iterator for entity type
        /// </summary>
        /// <returns>The entity iterator</returns>
        public abstract GeometricEntityIterator GetEntityIterator();

        /// <summary>
        /// Gets a type specific entity iterator for entity type
        /// </summary>
        /// <param name="type">The type for all the entities returned by the iterator</param>
        /// <returns>The entity iterator</returns>
        public abstract GeometricEntityIterator GetEntityIterator(GeometricEntityType type);

        /// <summary>
        /// Gets a entity instance by given name and type
        /// </summary>
        /// <remarks>
        /// Returns null if such instance does not exist.
        /// </remarks>
        /// <param name="name">The name of the entity</param>
        /// <param name="type">The type of the entity</param>
        /// <returns>The geometric entity (or null if it doesn't exist in the model)</returns>
        public abstract GeometricEntity GetEntityByName(string name, GeometricEntityType type);

        /// <summary>
        /// Gets a unique entity associated with a given id
        /// </summary>
        /// <param name="id">The unique id for the enity</param>
        /// <returns>The geometric entity (or null if it doesn't exist in the model)</returns>
        public virtual GeometricEntity GetEntityByID(string id)
        {
            // The base always throws, so ID lookup is usable only on models that override it. The
            // null return described above comes only from an override.
            throw new System.Exception("Not Implemented");
        }

        /// <summary>
        /// Instantiates a new entity of given type based on the properties supplied in the parameter
        /// </summary>
        /// <remarks>
        /// The mechanism by which initial state of an entity is supplied is entirely service-dependant.
        /// </remarks>
        /// <param name="name">The name for the new alignment entity</param>
        /// <param name="type">The type of the new entity</param>
        /// <param name="parameters">The property list to apply to new entity</param>
        /// <returns>The new geometric entity</returns>
        /// <exception cref="System.ArgumentNullException">Thrown if parameters is null.</exception>
        /// <exception cref="System.ArgumentException">Thrown if invalid value provided.</exception>
        public abstract GeometricEntity CreateEntityByName(string name, GeometricEntityType type, IExtendedParameters parameters);

        /// <summary>
        /// Instantiates a new entity of given type based on based on a specified feature, type, and properties.
        /// </summary>
        /// <remarks>
        /// The mechanism by which initial state of an entity is supplied is entirely service-dependant.
        /// The created entity is added to the model. New entity is not usable until AddToModel(entity) is called.
        /// </remarks>
        /// <param name="featureName">The name of the feature for the new geometric entity</param>
        /// <param name="type">The type of the new geometric entity</param>
        /// <param name="parameters">The property list to apply to new entity. May be null</param>
        /// <returns>The new geometric entity or null if not dervied from a valid feature in the model.</returns>
        /// <exception cref="System.ArgumentNullException">Thrown if parameters is null.</exception>
        /// <exception cref="System.ArgumentException">Thrown if invalid value provided.</exception>
        public abstract GeometricEntity CreateEntityByFeature(string featureName, GeometricEntityType type, IExtendedParameters parameters);

        /// <summary>
        /// Instantiates a new entity of given type based only on the feature name. Feature must provide properties for creating/selecting this type of entity.
        /// </summary>
        /// <remarks>
        /// The mechanism by which initial state of an entity is supplied is entirely service-dependant.
        /// The created entity is added to the model. New entity is not usable until AddToModel(entity) is called.
        /// </remarks>
        /// <param name="name">Name of the new entity</param>
        /// <param name="type">The type of the new geometric entity</param>
        /// <returns>The new geometric entity or null if not dervied from a valid feature in the model.</returns>
        /// <exception cref="System.ArgumentNullException">Thrown if parameters is null.</exception>
        /// <exception cref="System.ArgumentException">Thrown if invalid value provided.</exception>
        public GeometricEntity CreateEntityByName(string name, GeometricEntityType type)
        {
            // This passes a null property list, so every implementation of the three-argument
            // overload must accept null parameters for this overload to work.
            return CreateEntityByName(name, type, null);
        }

        /// <summary>
        /// Instantiates a new entity of given type based only on the feature name.  
        /// </summary>
        /// <remarks>
        /// The mechanism by which initial state of an entity is supplied is entirely service-dependant.
        /// The created entity is added to the model. New enity is not usable until AddToModel(entity) is called.
        /// </remarks>
        /// <param name="featureName">Feature on in the model to bse created from</param>
        /// <param name="type">The type of the new geometric entity</param>
        /// <returns>The new geometric entity or null if not dervied from a valid feature in the model.</returns>
        /// <exception cref="System.ArgumentNullException">Thrown if parameters is null.</exception>
        /// <exception cref="System.ArgumentException">Thrown if invalid value provided.</exception>
        public GeometricEntity CreateEntityByFeature(string featureName, GeometricEntityType type)
        {
            // This passes a null property list, so every implementation of the three-argument
            // CreateEntityByFeature must accept null parameters for this overload to work.
            return CreateEntityByFeature(featureName, type, null);
        }

        /// <summary>
        /// Adds the newly instantiated geometric enity to the model
        /// </summary>
        /// <param name="entity">The newly created geometric enitiy</param>
        public abstract void AddToModel(GeometricEntity entity);

        /// <summary>
        /// Gets the features of the model
        /// </summary>
        /// <returns>IEnumerable of GeometricFeature</returns>
        public abstract IEnumerable<GeometricFeature> GetFeatures();

        /// <summary>
        /// Gets the features of the model given the type of feature to return
        /// </summary>
        /// <param name="featureType">The required featureType</param>
        /// <returns>.</returns>
        public virtual IEnumerable<GeometricFeature> GetFeatures(Type featureType)
        {
            // The base always throws, so models that do not override this support only the
            // unfiltered GetFeatures().
            throw new System.Exception("Not Implemented");
        }

        /// <summary>
        /// Deletes the geometric entity from the model
        /// </summary>
        /// <param name="entity">The geometry entity instance</param>
        public abstract void DeleteFromModel(GeometricEntity entity);

        /// <summary>
        /// Gets the native object of the underlying Geometry model implementation
        /// </summary>
        public abstract object NativeObject { get; }
    }
}
