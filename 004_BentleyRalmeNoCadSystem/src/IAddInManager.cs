using System;

namespace Bentley.RalmeNo.CadSystem
	{
	/// <summary>
	/// Allows to load dependend managed assemblies that are registered in various sources.
	/// </summary>
    public interface IAddInManager
        {

        /// <summary>
        /// load specific assemblies by a path and an attribute type, where the attribute type has a specific property with a specific value
        /// in an installation pathname read from configuration variable
        /// </summary>
        /// <param name="cfgVarName">configuration variable containing installation path to look for assembly</param>
        /// <param name="attributeType">attribute to be checked for</param>
        /// <param name="throwOnNotFound">throw if file not found</param>
        void LoadAssemblyListByConfigVar (string cfgVarName, Type attributeType, Boolean throwOnNotFound);

        /// <summary>
        /// loads an assembly with a specific name into the assembly catalog and checks attribute presence
        /// </summary>
        /// <param name="assemblyName">name of assembly to be loaded</param>
        /// <param name="attributeType">attribute which has to be present</param>
        /// <param name="throwOnNotFound">throw if file not found</param>
        void LoadAssembly (string assemblyName, Type attributeType, Boolean throwOnNotFound);

        /// <summary>
        /// load specific assemblies of a path by a file mask and checks a type it contains if it has an attribute with the requested value.
        /// Installation path will be read from a configuration variable
        /// </summary>
        /// <param name="cfgPathVar">configuration variable containing installation path to look for assembly</param>
        /// <param name="fileMask">name of file to be loaded</param>
        /// <param name="attributeType">attribute of types which has to be present and where the requested property equals the requested value</param>
        /// <param name="attributePropertyName">attribute property name to be checked for</param>
        /// <param name="attributePropertyValue">attribute property value to be checked for</param>
        void LoadAssemblyFromConfigPath (string cfgPathVar, string fileMask, Type attributeType, string attributePropertyName, string attributePropertyValue);

        /// <summary>
        /// load an assembly and instantiate a type which has to have an attribute with specific propertyvalues
        /// </summary>
        /// <param name="assemblyName">name of assembly to be loaded</param>
        /// <param name="attributeType">attribute of type which has to be present and where the requested property equals the requested value</param>
        /// <param name="throwOnNotFound">throw if file not found</param>
        /// <param name="attributePropertyName">attribute property name to be checked for</param>
        /// <param name="attributePropertyValue">attribute property value to be checked for</param>
        /// <returns>instance of a class that matched the criteria</returns>
        object LoadClassFromAssembly (string assemblyName, Type attributeType, Boolean throwOnNotFound, string attributePropertyName, string attributePropertyValue);

        /// <summary>
        /// load specific assemblies from a path defined by configiuration variable and a file mask, 
        /// instantiate all types which have an attribute with specific propertyvalues
        /// </summary>
        /// <param name="cfgPathVar">configuration variable containing installation path to look for assembly</param>
        /// <param name="fileMask">name of file to be loaded</param>
        /// <param name="attributeType">type attribute which has to be present</param>
        /// <param name="attributePropertyName">attribute property name to be checked for</param>
        /// <param name="attributePropertyValue">attribute property value to be checked for</param>
        /// <returns>instances of types that matched the criteria</returns>
        object[] LoadClassesFromAssemblies (string cfgPathVar, string fileMask, Type attributeType, string attributePropertyName, string attributePropertyValue);

        /// <summary>
        /// load specific assemblies by a path and an attribute type, where the attribute type has a specific property with a specific value
        /// in an installation path given a configuration variable
        /// </summary>
        /// <param name="cfgPathVar">configuration variable containing installation path to look for assembly</param>
        /// <param name="fileMask">name of file to be loaded</param>
        /// <param name="attributeType">type attribute which has to be present</param>
        /// <returns>instance of Assembly</returns>
        Type[] LoadTypesFromAssembliesConfigPath (string cfgPathVar, string fileMask, Type attributeType);

        /// <summary>
        /// load specific assemblies and check type and constructor
        /// </summary>
        /// <param name="cfgVarName">configuration variable containing installation path to look for assembly</param>
        /// <param name="attributeType">The attribute type.</param>
        /// <returns>instance of Assembly</returns>
        Type[] LoadTypesFromAssembliesListByConfigVar (string cfgVarName, Type attributeType);

        /// <summary>
        /// load specific assemblies of a config path by a file mask and checks a type it contains if it has an attribute with the requested value.
        /// </summary>
        /// <param name="cfgVarName">configuration variable containing installation path to look for assembly</param>
        /// <param name="attributeType">attribute to be checked for</param>
        /// <param name="throwOnNotFound">throw if file not found</param>
        /// <param name="attributePropertyName">attribute property name to be checked for</param>
        /// <param name="attributePropertyValue">attribute property value to be checked for</param>
        void LoadAssemblyListByConfigVar (string cfgVarName, Type attributeType, Boolean throwOnNotFound, string attributePropertyName, string attributePropertyValue);

        }
	}
