/*
 * Gives browser script a view of a System.Type. Wrap keeps one wrapper per type in a shared cache,
 * so wrapping the same type twice returns the same instance. CollectInfo fills the field,
 * property, method and constructor arrays once. The count and indexed getters read those arrays
 * directly, so CollectInfo must be called first or they throw NullReferenceException. Methods and
 * constructors are sorted, so an index passed back from script points at the same member on every
 * call.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Browser;


namespace FensaRex.TestComplete.AgAgent.Core.Reflection
{
    /// <summary>
    /// wraps Type
    /// </summary>
    [ScriptableType]
    public class TypeWrapper :ObjectWrapper
    {

        #region Constants

        /// <summary>
        /// signature returned for array types
        /// </summary>
        private const string cAgType_SignatureArray = "System.Array*";
        /// <summary>
        /// signature returned for enum types
        /// </summary>
        private const string cAgType_SignatureEnum = "System.Enum*";
        /// <summary>
        /// signature returned for nullable types
        /// </summary>
        private const string cAgType_SignatureNullable = "System.Nullable*";
        private const bool supportHiddenMembers = false;
        /// <summary>
        /// fields we care about
        /// </summary>
        private const BindingFlags fieldsFilter = BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public;
        /// <summary>
        /// properties we care about
        /// </summary>
        private const BindingFlags propertiesFilter = BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public;
        /// <summary>
        /// methods we care about
        /// </summary>
        private const BindingFlags methodsFilter = BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public;
        /// <summary>
        /// constructors we care about
        /// </summary>
        private const BindingFlags constructorsFilter = BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public;

        #endregion

        #region Fields
     
        /// <summary>
        /// Shared by all threads and guarded by locking on the dictionary itself; the key adds the
        /// type handle hash to the full name, so two distinct types with the same full name usually
        /// get separate entries.
        /// </summary>
        private static Dictionary<string, TypeWrapper> types =  new Dictionary<string,TypeWrapper>();
        /// <summary>
        /// Never reset, so a cached wrapper keeps its first snapshot of members.
        /// </summary>
        private bool isInfoCollected;
        /// <summary>
        /// These four arrays stay null until CollectInfo runs.
        /// </summary>
        private FieldInfo[] fields;
        private PropertyInfo[] properties;
        private MethodInfo[] methods;
        private ConstructorInfo[] constructors;
        #endregion

        #region Contructors 
       
        private TypeWrapper(Type toWrap): base(toWrap)
        {
        }

        #endregion

        /// <summary>
        /// A factory. Wraps a type
        /// </summary>
        /// <param name="toWrap"></param>
        /// <returns>a wrapped type</returns>
        internal static TypeWrapper Wrap(Type toWrap)
        {
            // Null is returned as is and never cached.
            if (toWrap == null) return null;
            TypeWrapper typeWrapper;
            
            // Unique id will be the full name + type id
            string uniqueTypeId = GetUniqueTypeId(toWrap);
            typeWrapper = null;
            lock (types)
            {
                // Lookup and insert share one lock, so two threads wrapping the same type cannot
                // both reach Add, which would throw on the duplicate key.
                if (!types.TryGetValue(uniqueTypeId, out typeWrapper))
                {
                    typeWrapper = new TypeWrapper(toWrap);
                    types.Add(uniqueTypeId, typeWrapper);
                }
            }
            return typeWrapper;
        }

        private static string GetUniqueTypeId(Type type)
        {
            // If FullName is null, as for a generic type parameter, concatenation treats it as
            // empty and the key is just the hash digits.
            return type.FullName + GetTypeHandle(type).ToString();
        }


        /// <summary>
        /// Wrappers already handed out keep working, but later Wrap calls build new instances, so
        /// they are no longer the same objects as the old ones.
        /// </summary>
        internal static void ClearCache()
        {
            lock (types)
            {
                types.Clear();
            }
        }
       
        public void CollectInfo()
        {
            Type wrapped = Unwrap() as Type;
            // Locking on the instance makes concurrent calls on one cached wrapper collect only
            // once; the accessor methods do not take this lock.
            lock (this)
            {
                if (!this.isInfoCollected)
                {

                    CollectFields(wrapped);
                
                    CollectProperties(wrapped);
                
                    CollectMethods(wrapped);
                
                    CollectConstructors(wrapped);
                
                    // Set only after all four collections finish; if one throws, the next call
                    // starts again.
                    isInfoCollected = true;
                }
            }


        }

        private static int GetTypeHandle(Type type)
        {
            return (type.TypeHandle.GetHashCode());
        }

        /// <summary>
        /// Checks run in order: enum, then System.Array itself (not IsArray, so it gives its full
        /// name), then any array, then a closed Nullable&lt;T&gt;; so int[] gives the array
        /// signature, int? the nullable one, and an open Nullable&lt;&gt; definition, having no
        /// underlying type, falls through to its full name.
        /// </summary>
        public string GetSignature()
        {
            Type wrapped = Unwrap() as Type;

            //if this type is any kind of enum -> return the identifier
            if (wrapped.IsEnum)
                return cAgType_SignatureEnum;

            if(wrapped.Equals(typeof(Array)))
                return typeof(Array).FullName;


            if (wrapped.IsArray)
                return (cAgType_SignatureArray);

            //if this is a nullable parameter and it is generic parameter return nullable identifier
            if (wrapped.IsGenericType && wrapped.GetGenericTypeDefinition() == typeof(Nullable<>))
            {
                //if the type has an underlying type return nullable identifier
                if (Nullable.GetUnderlyingType(wrapped) != null)
                    return cAgType_SignatureNullable;

            }
            //return full name of type
            return wrapped.FullName;
        }

        public string GetName()
        {
            Type type = Unwrap() as Type;

            return type.Name;
        }

        public string GetFullName()
        {
            Type type = Unwrap() as Type;
            return type.FullName;
        }        
        
        public string GetNamespace()
        {
            Type type = Unwrap() as Type;
            return type.Namespace;
        }

        public AssemblyWrapper GetAssembly()
        {
            Type type = Unwrap() as Type;
            return AssemblyWrapper.Wrap(type.Assembly);
        }

        public int GetTypeHandle()
        {
            Type wrapped = Unwrap() as Type;
            return GetTypeHandle(wrapped);
        }

        public TypeWrapper GetBaseType()
        {
            Type type = Unwrap() as Type;

            Type baseType = type.BaseType;
            // Null for System.Object and for interfaces, whose BaseType is null.
            return (baseType != null) ? Wrap(baseType) : null;
        }

        public bool GetIsInterface()
        {
            Type type = Unwrap() as Type;
            return type.IsInterface;
        }

        /// <summary>
        /// Type.GetArrayRank throws for types that are not arrays.
        /// </summary>
        public int GetArrayRank()
        {
            return (Unwrap() as Type).GetArrayRank();
        }

        public TypeWrapper GetElementType()
        {
            return Wrap((Unwrap() as Type).GetElementType());
        }

        public bool GetIsByRef()
        {
            return (Unwrap() as Type).IsByRef;
        }

        /// <summary>
        /// Null unless the type is a closed Nullable&lt;T&gt;, so int? yields the wrapper for
        /// Int32.
        /// </summary>
        public TypeWrapper GetNullableUnderlyingType()
        {
            return Wrap(Nullable.GetUnderlyingType(Unwrap() as Type));
        }

        private void CollectFields(Type wrapped)
        {
            // Only public members declared on this type, instance and static alike; inherited ones
            // must be read through the base type's wrapper.
            fields = wrapped.GetFields(fieldsFilter);
        }
       

        public int GetFieldsCount()
        {
            return (fields.Length);
        }

        /// <summary>
        /// idx runs from 0 to GetFieldsCount() - 1; anything outside throws
        /// IndexOutOfRangeException.
        /// </summary>
        public FieldInfoWrapper GetField(int idx)
        {
            return (FieldInfoWrapper.Wrap(fields[idx]));
        }

        private void CollectProperties(Type wrapped)
        {
            properties = wrapped.GetProperties(propertiesFilter);
        }

        public int GetPropertiesCount()
        {
            return (properties.Length);
        }

        public PropertyInfoWrapper GetProperty(int idx)
        {
            return (PropertyInfoWrapper.Wrap(properties[idx]));
        }

        private void CollectMethods(Type wrapped)
        {
            // Public property and event accessor methods are included here too, since reflection
            // returns them as ordinary methods.
            methods = wrapped.GetMethods(methodsFilter);
            // The sorted order, as set by MethodBaseWrapper.Comparer, is the order that GetMethod
            // indexes refer to.
            Array.Sort(methods, MethodBaseWrapper.Comparer);
        }

        public int GetMethodsCount()
        {
            return (methods.Length);
        }

        public MethodInfoWrapper GetMethod(int idx)
        {
            return (MethodInfoWrapper.Wrap(methods[idx]));
        }

        private void CollectConstructors(Type wrapped)
        {
            // A static constructor is not public, so the Static flag adds nothing here and only
            // public instance constructors are returned.
            constructors = wrapped.GetConstructors(constructorsFilter);
            Array.Sort(constructors, MethodBaseWrapper.Comparer);
        }

        public int GetConstructorsCount()
        {
            return (constructors.Length);
        }

        public ConstructorInfoWrapper GetConstructor(int idx)
        {
            return (ConstructorInfoWrapper.Wrap(constructors[idx]));
        }


    }
}
