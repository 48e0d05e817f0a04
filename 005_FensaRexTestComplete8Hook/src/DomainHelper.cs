/*
 * Exposes managed runtime services to a COM host through three COM-visible classes. DomainHelper
 * subscribes to an application domain's assembly-load and unload events and forwards them to a
 * host callback. It also hands out numeric cookies that identify managed objects by reference
 * while holding them only weakly. MarshalHelper lets the host create objects, read and write
 * fields, call methods and constructors, box and unbox primitives, cast reflection objects, and
 * query type, member and enum metadata. Its methods ending in 3 convert incoming arguments to the
 * declared types and wrap outgoing non-primitive results in ObjectWrapper3, which the conversion
 * unwraps again when such a value is passed back.
 */
using System;
using System.Runtime.InteropServices;
using System.Reflection;
using System.Collections;

namespace FensaRex.TestComplete8.Hook
{
    #region - DomainHelper -
    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
    [GuidAttribute("22688C7F-964A-4f4c-B998-B46BAF16EFB1")]
    [System.Security.SuppressUnmanagedCodeSecurity]
    public class DomainHelper
    {
        /// <summary>
        /// Set by Initialize and cleared by DoDispose; the event handlers and the dispose paths
        /// assume Initialize ran first.
        /// </summary>
        private AppDomain domain = null;
        /// <summary>
        /// Host-side sink that receives assembly-load and domain-unload notifications; on dispose
        /// it is released as a COM object when it is one.
        /// </summary>
        private ItcClrAppDomainEvents callback = null;
        
        /// <summary>
        /// isInitialized guards Dispose and the finalizer, which would otherwise dereference a null
        /// domain. isDisposed is read and set under the lock, so only the first of Dispose, the
        /// finalizer or the unload handler runs DoDispose.
        /// </summary>
        private bool isInitialized = false;
        private bool isDisposed = false;
        
        /// <summary>
        /// Next cookie to hand out; it only increases, so a slot reused for a new object gets a
        /// fresh number.
        /// </summary>
        private long newObjectCookie = 0;
        /// <summary>
        /// Cookie table scanned linearly by GetObjectCookie; slots are reused rather than removed,
        /// so its count never shrinks.
        /// </summary>
        ArrayList liveObjects = new ArrayList(400);
        
        /// <summary>
        /// One table slot: a null Ref marks a free slot, and a collected target marks a slot that
        /// becomes free on the next scan.
        /// </summary>
        private class LiveObject
        {
            public WeakReference Ref;
            public long Cookie;
        }
        
        public DomainHelper() {}

        /// <summary>
        /// Must be called before anything else. The callback arrives as a COM interface and is cast
        /// to the event type, so an object that does not implement it fails here with
        /// InvalidCastException.
        /// </summary>
        public void Initialize(AppDomain domain, [MarshalAs(UnmanagedType.Interface)] object callback)
        {
            this.domain = domain;
            this.callback = (ItcClrAppDomainEvents)callback;

            // Do not dispose as this wrapper is published to host
            
            domain.AssemblyLoad +=
                new AssemblyLoadEventHandler(OnAssemblyLoad);
            domain.DomainUnload +=
                new EventHandler(OnDomainUnload);

            isInitialized = true;
        }

        /// <summary>
        /// Releases without notifying the host, unlike the finalizer and unload paths, which call
        /// OnDomainUnload first.
        /// </summary>
        public void Dispose()
        {
            if (!isInitialized)
                return;
            bool doDispose;
            lock (this)
            {
                doDispose = !isDisposed;
                isDisposed = true;
            };
            if (doDispose)
                DoDispose();
        }

        private void DoDispose()
        {
            // A new delegate over the same method and instance compares equal, so this removes the
            // handlers added in Initialize.
            domain.AssemblyLoad -=
                new AssemblyLoadEventHandler(OnAssemblyLoad);
            domain.DomainUnload -=
                new EventHandler(OnDomainUnload);

            // ReleaseComObject throws on a plain managed object, so it is called only when the
            // callback is a runtime-callable wrapper.
            if (Marshal.IsComObject(callback))
                Marshal.ReleaseComObject(callback);
            callback = null;
            domain = null;
            
            liveObjects = null;
        }
        
        /// <summary>
        /// Returns a stable number for obj: the same object keeps its cookie while it stays alive.
        /// The table holds it only through a weak reference, so it does not keep the object from
        /// collection.
        /// </summary>
        public long GetObjectCookie([MarshalAs(UnmanagedType.Interface)] object obj)
        {
            long result;
            // Since we are used by remote process it it is required
            // to  handle concurrency
            lock (this)
            {
                LiveObject freeObject = null;
                // The scan goes on past the first free slot, since obj may already sit further
                // down, and it clears each dead entry it meets. Example: slots {cookie 0 alive X,
                // cookie 1 collected}, call with Y: slot 1 is cleared and remembered, no match is
                // found, and slot 1 gets Y with cookie 2.
                foreach (object o in liveObjects)
                {
                    LiveObject liveObject = (LiveObject) o;

                    if (liveObject.Ref == null)
                    {
                        if (freeObject == null)
                            freeObject = liveObject;
                        continue;
                    }

                    object target = liveObject.Ref.Target;
                    if (target == null)
                    {
                        liveObject.Ref = null;
                        liveObject.Cookie = -1;
                        if (freeObject == null)
                            freeObject = liveObject;
                    }
                    else if (Object.ReferenceEquals(target, obj))
                    {
                        // We have found a managed object which is
                        // exactly the same as the client implementation object,
                        // so just return its cookie
                        return liveObject.Cookie;
                    }
                }

                // The table grows only when no free or dead slot was found.
                if (freeObject == null)
                {
                    freeObject = new LiveObject();
                    liveObjects.Add(freeObject);
                }

                freeObject.Ref = new WeakReference(obj);
                freeObject.Cookie = newObjectCookie++;
                result = freeObject.Cookie;
            }
            
            return result;
        }

        /// <summary>
        /// An exception escaping a finalizer ends the process, so the host notification is wrapped
        /// in an empty catch; here it runs on the finalizer thread.
        /// </summary>
        ~DomainHelper()
        {
            if (!isInitialized)
                return;
            bool doDispose;
            lock (this)
            {
                doDispose = !isDisposed;
                isDisposed = true;
            };
            if (doDispose)
            {
                try
                {
                    callback.OnDomainUnload();
                }
                catch (Exception)
                {
                }
                DoDispose();
            }
        }

        /// <summary>
        /// The host always receives a string, which is empty when the event carries no assembly or
        /// name.
        /// </summary>
        private void OnAssemblyLoad(object sender, AssemblyLoadEventArgs args)
        {
            String assembly = null;
            Assembly loadedAssembly = args.LoadedAssembly;
            if (loadedAssembly != null)
                assembly = loadedAssembly.FullName;
            callback.OnAssemblyLoad(assembly != null ? assembly : "");
        }

        /// <summary>
        /// The host is notified before DoDispose, while callback is still set; later Dispose or
        /// finalizer calls find isDisposed true and do nothing.
        /// </summary>
        private void OnDomainUnload(object sender, EventArgs e)
        {
            bool doDispose;
            lock (this)
            {
                doDispose = !isDisposed;
                isDisposed = true;
            };
            if (doDispose)
            {
                callback.OnDomainUnload();
                DoDispose();
            }
        }
    }
    
	#endregion

	#region - ObjectWrapper3 -
	/// <summary>
	/// Carries any object to the host as an opaque interface pointer; ChangeType3 unwraps it when
	/// it comes back as an argument or an array element.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[ComVisible(true)]
	[GuidAttribute("B1603EC6-5A0B-4766-AB4F-1A15DE50A709")]
	[System.Security.SuppressUnmanagedCodeSecurity]
	public class ObjectWrapper3
	{
		private object source;

		public ObjectWrapper3(object source)
		{
			this.source = source;
		}

		[return: MarshalAs(UnmanagedType.Interface)]
		public object GetSource()
		{
			return source;
		}
	}
	#endregion

	#region - MarshalHelper -
    /// <summary>
    /// The unsuffixed members pass arguments and results through unchanged as interface pointers,
    /// so the caller must supply exact types. The members ending in 3 coerce arguments with
    /// ChangeType3 and shape results with ConvertResult3.
    /// </summary>
    [GuidAttribute("241F38DC-EE22-4be8-89A4-B24DEB39F5FB")]
    [ComVisible(true)]
    [System.Security.SuppressUnmanagedCodeSecurity]
    [ClassInterface(ClassInterfaceType.None)]
    public class MarshalHelper
    {
        public MarshalHelper() {}

        [return: MarshalAs(UnmanagedType.Interface)]
        public object CreateInstance(Type type)
        {
            return Activator.CreateInstance(type);
        }

        [return: MarshalAs(UnmanagedType.Interface)]
        public object GetField(FieldInfo field,
            [MarshalAs(UnmanagedType.Interface)] object obj)
        {
            return field.GetValue(obj);
        }

        public void SetField(FieldInfo field,
            [MarshalAs(UnmanagedType.Interface)] object obj,
            [MarshalAs(UnmanagedType.Interface)] object value)
        {
            field.SetValue(obj, value);
        }

        [return: MarshalAs(UnmanagedType.Interface)]
        public object CallMethod(MethodInfo method,
            [MarshalAs(UnmanagedType.Interface)] object obj,
            [MarshalAs(UnmanagedType.Interface)] object parameters)
        {
            // parameters must be an object array already holding values of the declared types; no
            // conversion happens here.
            return method.Invoke(obj, (object[])parameters);
        }

        [return: MarshalAs(UnmanagedType.Interface)]
        public object CallConstructor(ConstructorInfo constructor,
            [MarshalAs(UnmanagedType.Interface)] object parameters)
        {
            return constructor.Invoke((object[])parameters);
        }

		/// <summary>
		/// Shapes a result for the host. Arrays become object arrays of the same rank and bounds,
		/// with elements converted by ChangeType3 but not wrapped. Enums become their name string,
		/// primitives pass as is, and everything else is wrapped in ObjectWrapper3, including
		/// string, decimal and DateTime, which are not primitive.
		/// </summary>
		private static object ConvertResult3(object result)
		{
			if (result == null)
				return null;
			if (result.GetType().IsArray)
				return ChangeType3(result, typeof(object[]));
			else
				if (result.GetType().IsEnum)
				return EnumInstanceToString(result);
			else
				if (result.GetType().IsPrimitive)
				return result;
			else
				return new ObjectWrapper3(result);
		}

		public object GetField3(FieldInfo field,
			[MarshalAs(UnmanagedType.Interface)] object obj)
		{
			object result = field.GetValue(obj);
			return ConvertResult3(result);
		}

		public void SetField3(FieldInfo field,
			[MarshalAs(UnmanagedType.Interface)] object obj,
			object value)
		{
			// Example: a host integer stored into a field of type long goes through
			// Convert.ChangeType, and a wrapped object is unwrapped first.
			field.SetValue(obj, ChangeType3(value, field.FieldType));
		}

		public object CallMethod3(MethodInfo method,
			[MarshalAs(UnmanagedType.Interface)] object obj,
			object[] parameters)
		{
			// Converts each argument in place to its declared type, matched by position; ref and
			// out parameters convert to the type they refer to.
			ParameterInfo[] methodParameters = ((MethodBase)method).GetParameters();
			for (int i = 0; i < parameters.Length; i++)
			{
				parameters[i] = ChangeType3(parameters[i], methodParameters[i].ParameterType);
			}
			object result = method.Invoke(obj, parameters);
			return ConvertResult3(result);
		}

		public object CallConstructor3(ConstructorInfo constructor,
			object[] parameters)
		{
			ParameterInfo[] constructorParameters = ((MethodBase)constructor).GetParameters();
			for (int i = 0; i < parameters.Length; i++)
			{
				parameters[i] = ChangeType3(parameters[i], constructorParameters[i].ParameterType);
			}
			object result = constructor.Invoke(parameters);
			return ConvertResult3(result);
		}

		[return: MarshalAs(UnmanagedType.Interface)]
		public object NewArray(Type elementType, int length)
		{
			// Creates a one-dimensional, zero-based array; a negative length throws.
			return Array.CreateInstance(elementType, length);
		}

		[return: MarshalAs(UnmanagedType.Interface)]
		public object GetArrayValue([MarshalAs(UnmanagedType.Interface)] object array, int index)
		{
			// Takes a single index, so it reads only one-dimensional arrays.
			return ((Array)array).GetValue(index);
		}

		public void SetArrayValue([MarshalAs(UnmanagedType.Interface)] object array, [MarshalAs(UnmanagedType.Interface)] object value, int index)
		{
			((Array)array).SetValue(value, index);
		}

		public int GetArrayLength([MarshalAs(UnmanagedType.Interface)] object array)
		{
			return ((Array)array).Length;
		}

		[return: MarshalAs(UnmanagedType.Interface)]
		public object BoxBoolean(bool value)  // returns Boolean
		{
			return value;
		}

		[return: MarshalAs(UnmanagedType.Interface)]
		public object BoxChar(char value)  // returns Char
		{
			return value;
		}

		[return: MarshalAs(UnmanagedType.Interface)]
		public object BoxSByte(sbyte value)  // returns SByte
		{
			return value;
		}

		[return: MarshalAs(UnmanagedType.Interface)]
		public object BoxByte(byte value)  // returns Byte
		{
			return value;
		}

		[return: MarshalAs(UnmanagedType.Interface)]
		public object BoxInt16(short value)  // returns Int16
		{
			return value;
		}

		[return: MarshalAs(UnmanagedType.Interface)]
		public object BoxUInt16(ushort value)  // returns UInt16
		{
			return value;
		}

		[return: MarshalAs(UnmanagedType.Interface)]
		public object BoxInt32(int value)  // returns Int32
		{
			return value;
		}

		[return: MarshalAs(UnmanagedType.Interface)]
		public object BoxUInt32(uint value)  // returns UInt32
		{
			return value;
		}

		[return: MarshalAs(UnmanagedType.Interface)]
		public object BoxInt64(long value)  // returns Int64
		{
			return value;
		}

		[return: MarshalAs(UnmanagedType.Interface)]
		public object BoxUInt64(ulong value)  // returns UInt64
		{
			return value;
		}

		[return: MarshalAs(UnmanagedType.Interface)]
		public object BoxSingle(float value)  // returns Single
		{
			return value;
		}

		[return: MarshalAs(UnmanagedType.Interface)]
		public object BoxDouble(double value)  // returns Double
		{
			return value;
		}

		[return: MarshalAs(UnmanagedType.Interface)]
		public object BoxString(string value)  // returns String
		{
			return value;
		}

		[return: MarshalAs(UnmanagedType.Interface)]
		public object BoxDateTime(DateTime value)  // returns DateTime
		{
			return value;
		}

		[return: MarshalAs(UnmanagedType.Interface)]
		public object BoxDecimal(decimal value)  // returns Decimal
		{
			return value;
		}

		[return: MarshalAs(UnmanagedType.Interface)]
		public object BoxIntPtr(long value)  // returns IntPtr
		{
			// new IntPtr(long) throws OverflowException when the value does not fit the pointer
			// size of a 32-bit process.
			return new IntPtr(value);
		}

		[return: MarshalAs(UnmanagedType.Interface)]
		public object BoxUIntPtr(ulong value)  // returns UIntPtr
		{
			return new UIntPtr(value);
		}

		[return: MarshalAs(UnmanagedType.Interface)]
		public object BoxDBNull()  // returns DBNull
		{
			return DBNull.Value;
		}

		public bool UnboxBoolean([MarshalAs(UnmanagedType.Interface)] object value)  // Boolean
		{
			// Each Unbox method casts to the exact boxed type: a boxed Int32 passed to UnboxInt16
			// throws InvalidCastException rather than narrowing.
			return (bool)value;
		}

		public char UnboxChar([MarshalAs(UnmanagedType.Interface)] object value)  // Char
		{
			return (char)value;
		}

		public sbyte UnboxSByte([MarshalAs(UnmanagedType.Interface)] object value)  // SByte
		{
			return (sbyte)value;
		}

		public byte UnboxByte([MarshalAs(UnmanagedType.Interface)] object value)  // Byte
		{
			return (byte)value;
		}

		public short UnboxInt16([MarshalAs(UnmanagedType.Interface)] object value)  // Int16
		{
			return (short)value;
		}

		public ushort UnboxUInt16([MarshalAs(UnmanagedType.Interface)] object value)  // UInt16
		{
			return (ushort)value;
		}

		public int UnboxInt32([MarshalAs(UnmanagedType.Interface)] object value)  // Int32
		{
			return (int)value;
		}

		public uint UnboxUInt32([MarshalAs(UnmanagedType.Interface)] object value)  // UInt32
		{
			return (uint)value;
		}

		public long UnboxInt64([MarshalAs(UnmanagedType.Interface)] object value)  // Int64
		{
			return (long)value;
		}

		public ulong UnboxUInt64([MarshalAs(UnmanagedType.Interface)] object value)  // UInt64
		{
			return (ulong)value;
		}

		public float UnboxSingle([MarshalAs(UnmanagedType.Interface)] object value)  // Single
		{
			return (float)value;
		}

		public double UnboxDouble([MarshalAs(UnmanagedType.Interface)] object value)  // Double
		{
			return (double)value;
		}

		public string UnboxString([MarshalAs(UnmanagedType.Interface)] object value)  // String
		{
			return (string)value;
		}

		public DateTime UnboxDateTime([MarshalAs(UnmanagedType.Interface)] object value)  // DateTime
		{
			return (DateTime)value;
		}

		public decimal UnboxDecimal([MarshalAs(UnmanagedType.Interface)] object value)  // Decimal
		{
			return (decimal)value;
		}

		public IntPtr UnboxIntPtr([MarshalAs(UnmanagedType.Interface)] object value)  // IntPtr
		{
			return (IntPtr)value;
		}

		public UIntPtr UnboxUIntPtr([MarshalAs(UnmanagedType.Interface)] object value)  // UIntPtr
		{
			return (UIntPtr)value;
		}

		public bool IsReferenceEquals(
			[MarshalAs(UnmanagedType.Interface)] object obj1,
			[MarshalAs(UnmanagedType.Interface)] object obj2
			)
		{
			return Object.ReferenceEquals(obj1, obj2);
		}

		public WeakReference CreateWeakReference(
			[MarshalAs(UnmanagedType.Interface)] object target
			)
		{
			// Together with GetWeakReferenceTarget, this lets the host watch an object without
			// keeping it alive; the target reads null once the object is collected.
			return new WeakReference(target);
		}

		[return: MarshalAs(UnmanagedType.Interface)]
		public object GetWeakReferenceTarget(WeakReference reference)
		{
			return reference.Target;
		}

		/// <summary>
		/// The F format gives the member name or comma-separated flag names, such as "Read, Write".
		/// If formatting throws, the numeric form from ToString("d") is used instead.
		/// </summary>
		public static string EnumInstanceToString(object value)
		{
			String result = null;
			try
			{
				result = Enum.Format(value.GetType(), value, "F");
			}
			catch
			{
			}
			if (result == null)
				result = ((Enum)value).ToString("d");
			return result;
		}

		public string GetEnumString(Type type,
			[MarshalAs(UnmanagedType.Interface)] object value)
		{
			return EnumInstanceToString(value);
		}

		[return: MarshalAs(UnmanagedType.Interface)]
		public object ParseEnumString(Type type, String value)
		{
			// The parse is case-insensitive and accepts numeric strings too; an unknown name
			// throws ArgumentException.
			return Enum.Parse(type, value, true);
		}

		[return: MarshalAs(UnmanagedType.Interface)]
		public Type GetTypeForObject(
			[MarshalAs(UnmanagedType.Interface)] object obj)
		{
			return obj.GetType();
		}
		
		/// <summary>
		/// Coerces a host value to toType. Wrappers are unwrapped, and arrays are rebuilt element
		/// by element with the same rank, lengths and lower bounds. IConvertible values go through
		/// enum parsing or Convert.ChangeType, and anything else, null included, is returned
		/// unchanged.
		/// </summary>
		private static object ChangeType3(object arg, Type toType)
		{
			if (arg is ObjectWrapper3)
				arg = (arg as ObjectWrapper3).GetSource();
			// A ref or out parameter takes a value of the type it refers to.
			if (toType.IsByRef)
				toType = toType.GetElementType();
			if (toType.IsArray && arg != null)
			{
				// Handle multi-dimensional arrays
				Array sourceArray = (Array)arg;
				int rank = sourceArray.Rank;
				int[] lowerBounds = new int[rank];
				int[] lengths     = new int[rank];
				int[] index       = new int[rank];
				for (int nx = 0; nx < rank; ++nx)
				{
					lowerBounds[nx] = sourceArray.GetLowerBound(nx);
					lengths[nx] = sourceArray.GetLength(nx);
					index[nx] = 0;
				}
				Array resultArray = Array.CreateInstance(toType.GetElementType(), lengths, lowerBounds);
				for (int i = 0; i < sourceArray.Length; i++)
				{
					// Splits the flat counter into one index per dimension, first dimension
					// fastest, each counted from its lower bound. With lengths {2,3} and lower
					// bounds 0, i=4 gives index {0,2}, and i from 0 to 5 visits each of the six
					// cells once. An empty array never enters this loop, so a zero length is never
					// divided by.
					int k = i;
					for (int r = 0; r < rank; r++)
					{
						index[r] = lowerBounds[r] + k % lengths[r];
						k = k / lengths[r];
					}
					object srcValue = sourceArray.GetValue(index);
					if (srcValue is ObjectWrapper3)
						srcValue = (srcValue as ObjectWrapper3).GetSource();
					resultArray.SetValue(ChangeType3(srcValue, toType.GetElementType()), index);
				}
				return resultArray;
			}
			else if (arg is IConvertible) // Including strings!
			{
				object result = null;
				// Enum targets are tried by parsing the value's text, so both a member name and
				// "2" work; a failed parse falls through to Convert.ChangeType.
				if (toType.IsEnum)
				{
					try
					{
						result = Enum.Parse(toType, arg.ToString(), true);
					}
					catch
					{
					}
				}
				if (result == null)
					result = Convert.ChangeType(arg, toType);
				return result;
			}
			else
				return arg;
		}

		public Type GetParameterType(ParameterInfo info)
		{
			return info.ParameterType;
		}

		public MethodBase CastMethodInfoToMethodBase(MethodInfo mi)
		{
			return mi;
		}

		public MethodInfo CastMethodBaseToMethodInfo(MethodBase mb)
		{
			// Throws InvalidCastException when mb is a constructor.
			return (MethodInfo)mb;
		}

		public ConstructorInfo CastMethodBaseToConstructorInfo(MethodBase mb)
		{
			return (ConstructorInfo)mb;
		}

		// The casts Object -> Xxx are not equal with the cast Object -> Yyy
		// because Object -> IUnknown -> Xxx is not equal to Object -> IUnknown -> Yyy

		// Especially, the casts of FieldInfo, MethodInfo, PropertyInfo, Type and Object 
		// to IUnknown are NOT equal to the casts to the corresponding reflective objects

		public MethodInfo CastIUnknownToMethodInfo([MarshalAs(UnmanagedType.Interface)] object obj)
		{
			return (MethodInfo)obj;
		}

		public PropertyInfo CastIUnknownToPropertyInfo([MarshalAs(UnmanagedType.Interface)] object obj)
		{
			return (PropertyInfo)obj;
		}

		public MethodBase CastIUnknownToMethodBase([MarshalAs(UnmanagedType.Interface)] object obj)
		{
			return (MethodBase)obj;
		}

		public FieldInfo CastIUnknownToFieldInfo([MarshalAs(UnmanagedType.Interface)] object obj)
		{
			return (FieldInfo)obj;
		}

		public ParameterInfo CastIUnknownToParameterInfo([MarshalAs(UnmanagedType.Interface)] object obj)
		{
			return (ParameterInfo)obj;
		}

		public MemberInfo CastIUnknownToMemberInfo([MarshalAs(UnmanagedType.Interface)] object obj)
		{
			return (MemberInfo)obj;
		}

		public Type CastIUnknownToType([MarshalAs(UnmanagedType.Interface)] object obj)
		{
			return (Type)obj;
		}

		/// <summary>
		/// Reports the type's assembly full name and the native pointer behind its runtime type
		/// handle.
		/// </summary>
		public void GetTypeInformation(Type type, out string typeAssemblyName, out IntPtr runtimeTypeHandle)
		{
            typeAssemblyName = type.Assembly.FullName;
            RuntimeTypeHandle typeHandle = type.TypeHandle;
            runtimeTypeHandle = typeHandle.Value;
		}
		
		public void GetMethodInformation(MethodBase mb, out Type returnType, out Type[] paramTypes)
		{
            // Get the return type
			if (mb is MethodInfo)
			{
				returnType = (mb as MethodInfo).ReturnType;
			}
			else
			{
				// Constructors have no return type, so the type the constructor was reflected from
				// is reported in its place.
				returnType = mb.ReflectedType;
			}
			// Get the params types
			ParameterInfo[] infos  = mb.GetParameters();
			paramTypes = new Type[infos.GetLength(0)];
			int i = 0;
			foreach (ParameterInfo info in infos)
			{
				paramTypes[i] = info.ParameterType;
				i++;
			}
		}

        public void GetSimpleMethodInformation(MethodBase mb, out String methodName, out bool isConstructor)
        {
			// Get the name of method
			methodName = mb.Name;
            isConstructor = mb.IsConstructor;
        }

		// Gets information about the PropertyInfo
		
		public bool GetPropertyInfomation(PropertyInfo property, Type type, out bool isPublic, out string propName, out MethodInfo getMethod, out MethodInfo setMethod)
		{
			propName = property.Name;
			getMethod = null;
			setMethod = null;
			isPublic = true;
			bool canRead = property.CanRead;
			bool canWrite = property.CanWrite;
			MethodInfo firstMethod = null;

			if (canRead)
				firstMethod = getMethod = property.GetGetMethod(true);
			// The getter decides whether the property is public; the setter only when there is
			// no getter.
			if (canWrite)
			{
				setMethod = property.GetSetMethod(true);
				if (firstMethod == null)
					firstMethod = setMethod;
			}
			if (firstMethod == null) 
				return false;
			isPublic = firstMethod.IsPublic;
			// Same filter as GetMethodsDeclaredInType: the accessor's original declaration must be
			// on type itself or on a type sharing its base. Example: for D deriving from B, an
			// override of a B property has declType B. B is not D, and B.BaseType (object) is not
			// D.BaseType (B), so the property is rejected.
			Type declType = firstMethod.GetBaseDefinition().DeclaringType;
			return (declType == type) || (declType.BaseType == type.BaseType);
		}

		// Gets information about the PropertyInfo
		// Includes only parameterless, publicly readable properties/
		// readonly or read-write publicly accessable properties
		
		public bool GetPropertyInfomation3(PropertyInfo property, out bool isPublic, out string propName, out MethodInfo getMethod, out MethodInfo setMethod)
		{
			isPublic = false;
			propName = null;
			getMethod = null;
			setMethod = null;

			// Indexers are skipped.
			if(property.GetIndexParameters().GetLength(0) > 0)
				return false;

			// Get the name and accessors of property
			propName = property.Name;
			// The overloads without a flag return only public accessors, so isPublic is always
			// true whenever this method returns true; write-only properties return false.
			getMethod = property.GetGetMethod();

			// There is no public getter exist
			if (getMethod == null)
				return false;

			isPublic = getMethod.IsPublic;
			setMethod = property.GetSetMethod();

			// If there is setter
			if (setMethod != null)
				isPublic = isPublic && setMethod.IsPublic;
			return true;
		}

		// Gets information about the FieldInfo 

		public void GetFieldInformation(FieldInfo field, out bool isPublic, out bool isPrivate, out Type fieldType, out String fieldName)
        {
			isPublic    = field.IsPublic;
			isPrivate   = field.IsPrivate;
            fieldType   = field.FieldType;
			fieldName   = field.Name;
        }

		// Gets the information about methods declared in the type
		
		public void GetMethodsDeclaredInType(BindingFlags flags,
											Type type,
											out MethodInfo[] methods)
		{
            // Copies matches into an oversized buffer, then into an exact-size array, keeping the
            // order GetMethods returned.
            MethodInfo[] candidates = type.GetMethods(flags);
            MethodInfo[] selection  = new MethodInfo[candidates.Length];

            int i = 0, j = 0;
            foreach (MethodInfo mb in candidates)
            {
                Type declType = mb.GetBaseDefinition().DeclaringType;

                // setters/getters on overriden properties can trash methods
                if (declType == type || declType.BaseType == type.BaseType)
                {
                    selection[j] = mb;
                    j++;
                }
            }

			methods = new MethodInfo[j];
			for (i = 0; i < j; i++)
				methods[i] = selection[i];
		}

        public void GetMethodParametersNames(MethodBase method, out string[] parametersNames)
        {
            ParameterInfo[] parameters = method.GetParameters();
            parametersNames = new String[parameters.GetLength(0)];
            for (int i = 0; i < parameters.Length; i++)
            {
                parametersNames[i] = parameters[i].Name;
            }
        }
		
		private bool IsMemberMarkedAsAccessible(MemberInfo member, out string groupName)
		{
			object[] attribs = member.GetCustomAttributes(true);
			groupName = null;
			bool result = false;
			foreach (object obj in attribs)
			{
                // Matched by full type name rather than by type identity, so an attribute with
                // that name from any assembly counts. Inherited attributes are included, and the
                // first match wins, with its ToString result becoming the group name.
                if ((obj != null) && (obj.GetType().FullName == "FensaRex.TestComplete.CustomControls.AccessibleMemberAttribute"))
				{
					groupName = obj.ToString();
					result = true;
					break;
				}
			}
			return result;
		}		
        
        public bool IsPropertyMarkedAsAccessible(PropertyInfo property, out string groupName)
		{
			return IsMemberMarkedAsAccessible(property,  out groupName);
		}

		public bool IsMethodMarkedAsAccessible(MethodBase method, out string groupName)
		{
			return IsMemberMarkedAsAccessible(method, out groupName);
		}

		public bool IsFieldMarkedAsAccessible(FieldInfo field)
		{
			String groupName = null;
			return IsMemberMarkedAsAccessible(field, out groupName);
		}
	}
	#endregion
}
