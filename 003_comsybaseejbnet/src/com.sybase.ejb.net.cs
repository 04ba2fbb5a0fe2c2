/*
 * Lets .NET code call EJB-style server components over IIOP. ContextUtil is a static facade. On
 * first use it gets the default provider's EjbConnection and creates one remote Context object;
 * its logging, security, rollback and data-source calls all go to that object. EjbProvider keeps
 * one provider per name. EjbConnection maps component names to remote home names through that
 * provider's name service, builds stubs by reflection and calls their parameterless create method.
 * The attribute classes only store strings or a TransactionType for code that reads them.
 * Context_Stub and ContextHome_Stub send each call over a fresh connection and retry on
 * RetryInvokeException. UserTransaction forwards to the transaction Current resolved from the same
 * name service.
 */
namespace com.sybase.ejb.net {
	public abstract class ContextUtil {
		/// <summary>
		/// Static field initializers run in the order they are written, so this field is set before
		/// _beanContext uses it. If either initializer throws, the type initializer fails and every
		/// later ContextUtil call throws TypeInitializationException.
		/// </summary>
		private static readonly EjbConnection _nameService
			=	EjbConnection . GetInstance ( ) ;
		/// <summary>
		/// Traced through EjbConnection.CreateInstance: the home type is Context's FullName plus
		/// "Home", which is ContextHome. The name "net_util/Context" splits at the '/' and becomes
		/// "ejb.components.net_util.ContextRemoteHome". The lookup builds a ContextHome_Stub, and
		/// invoking its create method returns the Context that every ContextUtil method below
		/// shares.
		/// </summary>
		private static readonly com . sybase . net . server . ejb . util .
		Context _beanContext
			=
			(
				com . sybase . net .
				server . ejb . util . Context
			)
			_nameService . CreateInstance
			(
				typeof
				(
					com . sybase . net . server . ejb . util . Context
				)
				, "net_util/Context"
			) ;
		/// <summary>
		/// Each log level is one remote call with the message as its only argument. Context_Stub
		/// retries it up to three times on RetryInvokeException before rethrowing the cause.
		/// </summary>
		public static void LogDebug ( System . String message )
		{
			{
				_beanContext . logDebug ( message ) ;
			}
		}
		public static void LogError ( System . String message )
		{
			{
				_beanContext . logError ( message ) ;
			}
		}
		public static void LogFatal ( System . String message )
		{
			{
				_beanContext . logFatal ( message ) ;
			}
		}
		public static void LogMessage ( System . String message )
		{
			{
				_beanContext . logMessage ( message ) ;
			}
		}
		public static void LogWarning ( System . String message )
		{
			{
				_beanContext . logWarning ( message ) ;
			}
		}
		/// <summary>
		/// Goes through the shared default-provider connection, so the name is mapped as in
		/// EjbConnection.LookupHome, and the result is a stub of interfaceType's "_Stub" class.
		/// </summary>
		public static System . Object LookupHome (
			System . Type interfaceType , System . String componentName )
		{
			{
				return
				(
					System . Object
				)
				_nameService . LookupHome ( interfaceType , componentName ) ;
			}
		}
		/// <summary>
		/// The caller passes the business interface; the home interface is found by appending
		/// "Home" to its full name, and the result is whatever that home's create method returns.
		/// </summary>
		public static System . Object CreateInstance (
			System . Type interfaceType , System . String componentName )
		{
			{
				return
				(
					System . Object
				)
				_nameService .
					CreateInstance ( interfaceType , componentName ) ;
			}
		}
		/// <summary>
		/// Answered by the server for the caller of the current remote request, not by any local
		/// security state.
		/// </summary>
		public static System . Boolean IsCallerInRole ( System . String role )
		{
			{
				return ( System . Boolean ) _beanContext . isCallerInRole ( role
				) ;
			}
		}
		public static System . String GetCallerPrincipal ( )
		{
			{
				return
				(
					System . String
				)
				_beanContext . getCallerPrincipal ( ) ;
			}
		}
		/// <summary>
		/// The remote side returns only a numeric id. The local ConnectionManagerImpl turns that id
		/// into the ConnectionWrapper, so both steps must refer to the same id space.
		/// </summary>
		public static com . sybase . jdbc . net . ConnectionWrapper
			GetDbConnection ( System . String dsName )
		{
			{
				// The Int64 id from the remote call is the only link between the server-side data
				// source named by dsName and the local wrapper.
				System . Int64 id =
					(
						System . Int64
					)
					_beanContext . getDbConnection ( dsName ) ;
				return
				(
					com . sybase . jdbc . net . ConnectionWrapper
				)
		com . sybase . jdbc . net . ConnectionManagerImpl . getConnection ( id )
				;
			}
		}
		/// <summary>
		/// Reads the remote rollback-only flag through the "_get_rollbackOnly" attribute operation
		/// of Context_Stub.
		/// </summary>
		public static System . Boolean GetRollbackOnly ( )
		{
			{
				return ( System . Boolean ) _beanContext . getRollbackOnly ( ) ;
			}
		}
		/// <summary>
		/// Marks the current transaction on the server as rollback-only. There is no matching local
		/// call to clear it.
		/// </summary>
		public static void SetRollbackOnly ( )
		{
			{
				_beanContext . setRollbackOnly ( ) ;
			}
		}
	}
	/// <summary>
	/// Holds a role list as one unparsed string. The field's "" default is replaced by the
	/// constructor argument, so passing null leaves Roles null.
	/// </summary>
	[
		System . AttributeUsage ( System . AttributeTargets . Class |
		System . AttributeTargets . Method )
	]
	public class DeclareRolesAttribute : System . Attribute {
		private System . String _roles = "" ;
		public DeclareRolesAttribute ( System . String roles )
		{
			{
				_roles = roles ;
			}
		}
		public System . String Roles
		{
			get
			{
				{
					return ( System . String ) _roles ;
				}
			}
			set
			{
				{
					_roles = value ;
				}
			}
		}
	}
	/// <summary>
	/// Keeps one provider per name. The private constructor means GetInstance is the only way to
	/// get one, so callers that use the same name share one instance.
	/// </summary>
	public class EjbProvider : com . sybase . iiop . net . GenericProvider {
		/// <summary>
		/// The map from provider name to initialized EjbProvider. Every read and write happens
		/// under a Monitor lock on this table.
		/// </summary>
		private static
			System . Collections . Hashtable _map = new System . Collections .
		Hashtable ( ) ;
		private EjbProvider ( )
		{
		}
		public static EjbProvider GetInstance ( )
		{
			{
				return (
					com . sybase . ejb . net . EjbProvider
				) GetInstance ( "default" ) ;
			}
		}
		/// <summary>
		/// Looks the name up under the lock and creates the provider only if it is absent. init
		/// runs before Add, so if init throws, nothing is cached and the next call tries again. A
		/// null name makes the Hashtable indexer throw ArgumentNullException.
		/// </summary>
		public static EjbProvider GetInstance ( System . String name )
		{
			{
				System . Object lockObj;
				// Same as lock(_map). The try/finally below always releases the monitor, even if
				// init throws.
				System . Threading . Monitor . Enter ( lockObj =
					(
						System . Collections . Hashtable
					)
					_map ) ;
				try
				{
					{
						EjbProvider ret =
							(
								com . sybase . ejb .
								net . EjbProvider
							)
							_map [ name ] ;
						if ( ret == null )
						{
							ret = new EjbProvider ( ) ;
							ret . init ( name , typeof ( EjbProvider ) ) ;
							_map . Add ( name , ret ) ;
						}
						return ret ;
					}
				} finally
				{
					System . Threading . Monitor . Exit ( lockObj ) ;
				}
			}
		}
		/// <summary>
		/// Builds a new EjbConnection on every call. It passes this provider's _providerName, which
		/// leads back through GetInstance's cache to this provider's connection pool.
		/// </summary>
		public EjbConnection GetConnection ( )
		{
			{
				return
				(
					com . sybase . ejb . net . EjbConnection
				)
				EjbConnection . GetInstance ( this . _providerName ) ;
			}
		}
	}
	[ System . AttributeUsage ( System . AttributeTargets . Method ) ]
	public class PostActivateAttribute : System . Attribute {
	}
	[ System . AttributeUsage ( System . AttributeTargets . Method ) ]
	public class PostConstructAttribute : System . Attribute {
	}
	[
		System . AttributeUsage ( System . AttributeTargets . Class |
		System . AttributeTargets . Method )
	]
	public class DenyAllAttribute : System . Attribute {
	}
	/// <summary>
	/// Each instance keeps the name service of its provider's connection pool. GetInstance does not
	/// cache instances, so each call asks the provider for its pool again.
	/// </summary>
	public class EjbConnection {
		private com . sybase . djc . rmi . iiop . NameService _remoteProvider =
			null ;
		private EjbConnection ( System . String providerName )
		{
			{
				// Creates and initializes the named provider on first use, so constructing a
				// connection can also trigger provider init.
				EjbProvider provider =
					(
						com . sybase .
						ejb . net . EjbProvider
					)
					EjbProvider . GetInstance ( providerName ) ;
				_remoteProvider =
					provider . GetConnectionPool ( ) . getNameService ( ) ;
			}
		}
		/// <summary>
		/// Resolves the name to a raw ObjectRef, then wraps it in a typed stub. The stub is created
		/// from interfaceType's own assembly by the name FullName + "_Stub", so "A.B.FooHome" needs
		/// a class "A.B.FooHome_Stub" there. If Assembly.CreateInstance finds no such type it
		/// returns null, and the _init call then throws NullReferenceException.
		/// </summary>
		private System . Object lookup (
			System . Type interfaceType , System . String componentName )
		{
			{
				com . sybase . iiop . net . ObjectRef objRef =
				(
					com . sybase . iiop . net . ObjectRef
				)
				_remoteProvider . resolve_str ( componentName ) ;
				System . String stubInterfaceName =
					interfaceType . FullName + "_Stub" ;
				System . Object stub =
				(
					com . sybase . iiop . net . ObjectRef
				)
				interfaceType . Assembly . CreateInstance (
						stubInterfaceName ) ;
			( (
				com . sybase . iiop . net .
				ObjectRef
			) stub )._init ( objRef ) ;
				return
				(
					System . Object
				)
				stub ;
			}
		}
		public static EjbConnection GetInstance ( )
		{
			{
				return
				(
					com . sybase . ejb . net . EjbConnection
				)
				GetInstance ( "default" ) ;
			}
		}
		public static EjbConnection GetInstance (
			System . String providerName )
		{
			{
				return
				(
					com . sybase . ejb . net . EjbConnection
				)
				new EjbConnection ( providerName ) ;
			}
		}
		/// <summary>
		/// A shared empty argument array for invoking the parameterless create method. It is never
		/// changed, so one instance serves every call.
		/// </summary>
		private static readonly System . Object[ ] EMPTY_OBJECT_ARRAY = new
		System . Object [ ] { } ;
		/// <summary>
		/// Splits at the first '/' only. "MyPkg/Account" becomes
		/// "ejb.components.mypkg.AccountRemoteHome": only the container part is lowercased. A name
		/// without '/' is resolved unchanged, and for "a/b/c" the part "b/c" is kept with its
		/// slash.
		/// </summary>
		public System . Object LookupHome ( System . Type interfaceType ,
		                                    System . String componentName )
		{
			{
				System . Int32 i = componentName . IndexOf ( '/' ) ;
				System . String remoteHomeName = componentName ;
				if ( i != - 1 )
				{
					System . String containerName =
						componentName . Substring ( 0 , i ) ;
					System . String mainComponentName =
						componentName . Substring ( i + 1 ) ;
					// The "ejb.components." prefix and "RemoteHome" suffix must match how homes
					// are registered in the name service. Otherwise resolve_str cannot find the
					// component.
					remoteHomeName = "ejb.components." +
						containerName . ToLower ( ) + "." + mainComponentName +
						"RemoteHome" ;
				}
				return
				(
					System . Object
				)
				lookup ( interfaceType , remoteHomeName ) ;
			}
		}
		/// <summary>
		/// The home type must sit in the same assembly as the interface and be named FullName +
		/// "Home". If it is absent, GetType returns null and the lookup fails on the null type.
		/// GetMethod("create") throws AmbiguousMatchException if create is overloaded. Exceptions
		/// thrown by create reach the caller wrapped in TargetInvocationException.
		/// </summary>
		public System . Object CreateInstance ( System . Type interfaceType ,
		                                        System . String componentName
		)
		{
			{
				System . Type homeType =
					(
						System . Type
					)
					interfaceType . Assembly . GetType (
						interfaceType . FullName + "Home" ) ;
				System . Object home =
					(
						System . Object
					)
					LookupHome ( homeType , componentName ) ;
				System . Reflection . MethodInfo method =
					(
						System . Reflection . MethodInfo
					)
		home . GetType ( ) . GetMethod ( "create" ) ;
				// Invoked with no arguments, so the home's create must take no parameters.
				// Otherwise Invoke throws a parameter-count mismatch.
				return
				(
					System . Object
				)
				method . Invoke ( home , EMPTY_OBJECT_ARRAY ) ;
			}
		}
		/// <summary>
		/// Each call builds a new UserTransaction, which resolves the transaction Current again
		/// from this connection's name service.
		/// </summary>
		public UserTransaction GetUserTransaction ( )
		{
			{
				return ( com . sybase . ejb . net . UserTransaction ) new
						UserTransaction ( this . _remoteProvider ) ;
			}
		}
	}
	/// <summary>
	/// A marker with no data; only its presence on a class or interface carries meaning.
	/// </summary>
	[
		System . AttributeUsage ( System . AttributeTargets . Class |
		System . AttributeTargets . Interface )
	]
	public class LocalAttribute : System . Attribute {
	}
	/// <summary>
	/// AllowMultiple lets several properties stack on one target. The XML fragment is built by
	/// inserting name and value verbatim, so ("timeout","30") gives &lt;property name="timeout"
	/// value="30"/&gt;.
	/// </summary>
	[
		System . AttributeUsage ( System . AttributeTargets . Class |
		System . AttributeTargets . Method,
		Inherited = false, AllowMultiple = true )
	]
	public class RemotePropertyAttribute : System . Attribute {
		private System . String _xml ;
		public System . String Xml
		{
			get
			{
				{
					return ( System . String ) _xml ;
				}
			}
			set
			{
				{
					_xml = value ;
				}
			}
		}
		public RemotePropertyAttribute ( System . String name ,
		                                 System . String value )
		{
			{
				// The Xml setter can later replace this built fragment with any string.
				this . _xml = "<property name=\"" + name + "\" value=\"" +
					value + "\"/>" ;
			}
		}
	}
	/// <summary>
	/// With the parameterless constructor, Name stays null until it is set.
	/// </summary>
	[ System . AttributeUsage ( System . AttributeTargets . Class ) ]
	public class StatefulComponentAttribute : System . Attribute {
		private System . String _name ;
		public StatefulComponentAttribute ( )
		{
		}
		public StatefulComponentAttribute ( System . String name )
		{
			{
				_name = name ;
			}
		}
		public System . String Name
		{
			get
			{
				{
					return ( System . String ) _name ;
				}
			}
			set
			{
				{
					_name = value ;
				}
			}
		}
	}
	[ System . AttributeUsage ( System . AttributeTargets . Method ) ]
	public class PrePassivateAttribute : System . Attribute {
	}
	/// <summary>
	/// Same fragment format as RemotePropertyAttribute; this one applies to the local home.
	/// </summary>
	[
		System . AttributeUsage ( System . AttributeTargets . Class |
		System . AttributeTargets . Method,
		Inherited = false, AllowMultiple = true )
	]
	public class LocalHomePropertyAttribute : System . Attribute {
		private System . String _xml ;
		public System . String Xml
		{
			get
			{
				{
					return ( System . String ) _xml ;
				}
			}
			set
			{
				{
					_xml = value ;
				}
			}
		}
		public LocalHomePropertyAttribute (
			System . String name , System . String value )
		{
			{
				this . _xml = "<property name=\"" + name + "\" value=\"" +
					value + "\"/>" ;
			}
		}
	}
	/// <summary>
	/// Same fragment format as RemotePropertyAttribute; this one applies to the local interface.
	/// </summary>
	[
		System . AttributeUsage ( System . AttributeTargets . Class |
		System . AttributeTargets . Method,
		Inherited = false, AllowMultiple = true )
	]
	public class LocalPropertyAttribute : System . Attribute {
		private System . String _xml ;
		public System . String Xml
		{
			get
			{
				{
					return ( System . String ) _xml ;
				}
			}
			set
			{
				{
					_xml = value ;
				}
			}
		}
		public LocalPropertyAttribute ( System . String name ,
		                                System . String value )
		{
			{
				this . _xml = "<property name=\"" + name + "\" value=\"" +
					value + "\"/>" ;
			}
		}
	}
	/// <summary>
	/// Has no constructor taking a name, so Name is only set through the property and is null
	/// otherwise.
	/// </summary>
	[ System . AttributeUsage ( System . AttributeTargets . Class ) ]
	public class MessageDrivenAttribute : System . Attribute {
		private System . String _name ;
		public System . String Name
		{
			get
			{
				{
					return ( System . String ) _name ;
				}
			}
			set
			{
				{
					_name = value ;
				}
			}
		}
		public MessageDrivenAttribute ( )
		{
		}
	}
	[
		System . AttributeUsage ( System . AttributeTargets . Class |
		System . AttributeTargets . Method )
	]
	public class PermitAllAttribute : System . Attribute {
	}
	[ System . AttributeUsage ( System . AttributeTargets . Method ) ]
	public class PreDestroyAttribute : System . Attribute {
	}
	/// <summary>
	/// As with the other component attributes, Name is null unless given.
	/// </summary>
	[ System . AttributeUsage ( System . AttributeTargets . Class ) ]
	public class ServiceComponentAttribute : System . Attribute {
		private System . String _name ;
		public ServiceComponentAttribute ( )
		{
		}
		public ServiceComponentAttribute ( System . String name )
		{
			{
				_name = name ;
			}
		}
		public System . String Name
		{
			get
			{
				{
					return ( System . String ) _name ;
				}
			}
			set
			{
				{
					_name = value ;
				}
			}
		}
	}
	/// <summary>
	/// Stores one role as given; the "" default only survives if the property setter is never used
	/// and the constructor gets "".
	/// </summary>
	[ System . AttributeUsage ( System . AttributeTargets . Class ) ]
	public class RunAsAttribute : System . Attribute {
		private System . String _role = "" ;
		public RunAsAttribute ( System . String role )
		{
			{
				_role = role ;
			}
		}
		public System . String Role
		{
			get
			{
				{
					return ( System . String ) _role ;
				}
			}
			set
			{
				{
					_role = value ;
				}
			}
		}
	}
	[
		System . AttributeUsage ( System . AttributeTargets . Class |
		System . AttributeTargets . Interface )
	]
	public class RemoteAttribute : System . Attribute {
	}
	/// <summary>
	/// Same fragment format as RemotePropertyAttribute; this one applies to the remote home.
	/// </summary>
	[
		System . AttributeUsage ( System . AttributeTargets . Class |
		System . AttributeTargets . Method,
		Inherited = false, AllowMultiple = true )
	]
	public class RemoteHomePropertyAttribute : System . Attribute {
		private System . String _xml ;
		public System . String Xml
		{
			get
			{
				{
					return ( System . String ) _xml ;
				}
			}
			set
			{
				{
					_xml = value ;
				}
			}
		}
		public RemoteHomePropertyAttribute (
			System . String name , System . String value )
		{
			{
				this . _xml = "<property name=\"" + name + "\" value=\"" +
					value + "\"/>" ;
			}
		}
	}
	/// <summary>
	/// Stores the exception list as one string; nothing here splits or checks it.
	/// </summary>
	[ System . AttributeUsage ( System . AttributeTargets . Method ) ]
	public class ThrowsAttribute : System . Attribute {
		private System . String _exceptions ;
		public ThrowsAttribute ( System . String exceptions )
		{
			{
				_exceptions = exceptions ;
			}
		}
		public System . String Exceptions
		{
			get
			{
				{
					return ( System . String ) _exceptions ;
				}
			}
			set
			{
				{
					_exceptions = value ;
				}
			}
		}
	}
	/// <summary>
	/// Like DeclareRolesAttribute, the role list stays one unparsed string, and a null argument
	/// gives a null Roles.
	/// </summary>
	[
		System . AttributeUsage ( System . AttributeTargets . Class |
		System . AttributeTargets . Method )
	]
	public class RolesAllowedAttribute : System . Attribute {
		private System . String _roles = "" ;
		public RolesAllowedAttribute ( System . String roles )
		{
			{
				_roles = roles ;
			}
		}
		public System . String Roles
		{
			get
			{
				{
					return ( System . String ) _roles ;
				}
			}
			set
			{
				{
					_roles = value ;
				}
			}
		}
	}
	/// <summary>
	/// Name is null with the parameterless constructor.
	/// </summary>
	[ System . AttributeUsage ( System . AttributeTargets . Class ) ]
	public class SharedComponentAttribute : System . Attribute {
		private System . String _name ;
		public SharedComponentAttribute ( )
		{
		}
		public SharedComponentAttribute ( System . String name )
		{
			{
				_name = name ;
			}
		}
		public System . String Name
		{
			get
			{
				{
					return ( System . String ) _name ;
				}
			}
			set
			{
				{
					_name = value ;
				}
			}
		}
	}
	/// <summary>
	/// Wraps the CosTransactions Current resolved under "CosTransactions/Current". Every method
	/// forwards to it, so begin, commit and rollback act on whatever transaction that Current
	/// associates with the calling context.
	/// </summary>
	public class UserTransaction {
		private com . sybase . org . omg . CosTransactions . Current _cur =
			null ;
		public UserTransaction ( com . sybase . djc . rmi . iiop . NameService
		                         nameService )
		{
			{
				// narrow turns the generic reference from resolve_str into a typed Current; it
				// must happen before any transaction call.
				_cur =
				(
					com . sybase . org . omg . CosTransactions . Current
				)
			com . sybase . org . omg . CosTransactions . CurrentHelper . narrow (
						nameService . resolve_str ( "CosTransactions/Current" ) )
				;
			}
		}
		public void begin ( )
		{
			{
				_cur . begin ( ) ;
			}
		}
		public void commit ( )
		{
			{
				// The true argument is the report_heuristics flag of the CosTransactions commit
				// operation.
				_cur . commit ( true ) ;
			}
		}
		public void rollback ( )
		{
			{
				_cur . rollback ( ) ;
			}
		}
		public void setRollbackOnly ( )
		{
			{
				_cur . rollback_only ( ) ;
			}
		}
		/// <summary>
		/// Returns the integer value of the CosTransactions Status enum, not a .NET enum.
		/// </summary>
		public System . Int32 getStatus ( )
		{
			{
				return
				(
					System . Int32
				)
				this . _cur . status . value ( ) ;
			}
		}
		public void setTransactionTimeout ( System . Int32 seconds )
		{
			{
				// Sets the timeout in seconds through the Current's timeout property.
				_cur . timeout = seconds ;
			}
		}
	}
	[ System . AttributeUsage ( System . AttributeTargets . Class ) ]
	public class StatelessComponentAttribute : System . Attribute {
		private System . String _name ;
		public StatelessComponentAttribute ( )
		{
		}
		public StatelessComponentAttribute ( System . String name )
		{
			{
				_name = name ;
			}
		}
		public System . String Name
		{
			get
			{
				{
					return ( System . String ) _name ;
				}
			}
			set
			{
				{
					_name = value ;
				}
			}
		}
	}
	[ System . AttributeUsage ( System . AttributeTargets . Class ) ]
	public class SynchronizedAttribute : System . Attribute {
	}
	/// <summary>
	/// The parameterless constructor sets Required, so a bare [Transaction] means Required rather
	/// than the enum's zero value BeanManaged.
	/// </summary>
	[
		System . AttributeUsage ( System . AttributeTargets . Class |
		System . AttributeTargets . Method )
	]
	public class TransactionAttribute : System . Attribute {
		private com . sybase . ejb . net . TransactionType _type ;
		public TransactionAttribute ( )
		{
			{
				_type = com . sybase . ejb . net . TransactionType . Required ;
			}
		}
		public TransactionAttribute (
			com . sybase . ejb . net . TransactionType type )
		{
			{
				_type = type ;
			}
		}
		public com . sybase . ejb . net . TransactionType Type
		{
			get
			{
				{
					return
					(
						com . sybase . ejb . net . TransactionType
					)
					_type ;
				}
			}
			set
			{
				{
					_type = value ;
				}
			}
		}
	}
	/// <summary>
	/// The values are fixed explicitly, so reordering members leaves each numeric value unchanged.
	/// </summary>
	public enum TransactionType {
		BeanManaged = 0 , Mandatory = 1 , Never = 2 , NotSupported = 3 ,
		Required = 4 , RequiresNew = 5 , Supports = 6
	}
}
namespace com.sybase.net.server.ejb.util {
	/// <summary>
	/// An IIOP client stub for Context. Every method opens a connection, writes any argument,
	/// invokes an operation by name and checks for a server exception before reading the result.
	/// Operation names must match the server's exactly.
	/// </summary>
	public class Context_Stub : com . sybase . iiop . net . ObjectRef , Context
	{
		/// <summary>
		/// One requestKey is taken before the loop and reused for every retry, together with the
		/// retry count. A RetryInvokeException at counts 0, 1 and 2 clears the last good endpoint
		/// and tries again; at count 3 its cause is thrown, so at most four attempts are made.
		/// Other exceptions leave the loop at once. "_get_callerPrincipal" is the CORBA
		/// attribute-getter form of the operation name.
		/// </summary>
		public System . String getCallerPrincipal ( )
		{
			{
				System . Object requestKey = _getRequestKey ( ) ;
				System . Int32 _retryCount = 0 ;
				while ( true )
				{
					com . sybase . iiop . net . Connection _conn = null ;
					try
					{
						{
							_conn = _connect ( ) ;
							// This operation takes no argument, so nothing is written to the
							// output stream before invoke.
							_conn . invoke ( this , "_get_callerPrincipal" ,
						requestKey , _retryCount ) ;
							_conn . forget ( requestKey ) ;
							com . sybase . iiop . net . CdrInputStream _input =
							(
							com . sybase . iiop . net . CdrInputStream
							)
							_conn . getInputStream ( ) ;
							System . String _exceptionType =
							(
							System . String
							)
							_conn . getExceptionType ( ) ;
							// A non-null exception type means the server replied with an
							// exception. It is thrown from inside the try, and it is not retried
							// unless it is itself a RetryInvokeException.
							if ( _exceptionType != null )
							{
							throw _conn . getSystemException ( ) ;
							}
							System . String _ret =
							(
							System . String
							)
							_input . readString ( ) ;
							return _ret ;
						}
					}
					catch (
					com . sybase . iiop . net . RetryInvokeException _e )
					{
						if ( _retryCount == 3 )
						{
							throw _e . getCause ( ) ;
						}
						// Clearing the last good endpoint lets the next _connect choose an
						// endpoint afresh instead of reusing the one that just failed.
						_setLastGoodEndPoint ( null ) ;
					} finally
					{
						// Runs after success, failure and before every retry, so each attempt
						// closes its own connection; _conn is null if _connect itself threw.
						if ( _conn != null )
						{
							_conn . close ( ) ;
						}
					}
					// Reached only after a caught RetryInvokeException, because every successful
					// path returns and every other exception leaves the loop.
					_retryCount ++ ;
				}
			}
		}
		/// <summary>
		/// Same retry loop as getCallerPrincipal. The data source name must be written to the
		/// output stream before invoke, and the reply is read as a CDR long into an Int64 id.
		/// </summary>
		public System . Int64 getDbConnection ( System . String p1 )
		{
			{
				System . Object requestKey = _getRequestKey ( ) ;
				System . Int32 _retryCount = 0 ;
				while ( true )
				{
					com . sybase . iiop . net . Connection _conn = null ;
					try
					{
						{
							_conn = _connect ( ) ;
							com . sybase . iiop . net . CdrOutputStream _output
						= ( com . sybase . iiop . net . CdrOutputStream )
						_conn . getOutputStream ( ) ;
							_output . writeString ( p1 ) ;
							_conn . invoke ( this , "getDbConnection" ,
						requestKey , _retryCount ) ;
							_conn . forget ( requestKey ) ;
							com . sybase . iiop . net . CdrInputStream _input =
							(
							com . sybase . iiop . net . CdrInputStream
							)
							_conn . getInputStream ( ) ;
							System . String _exceptionType =
							(
							System . String
							)
							_conn . getExceptionType ( ) ;
							if ( _exceptionType != null )
							{
							throw _conn . getSystemException ( ) ;
							}
							System . Int64 _ret =
							(
							System . Int64
							)
							_input . readLong ( ) ;
							return _ret ;
						}
					}
					catch (
					com . sybase . iiop . net . RetryInvokeException _e )
					{
						if ( _retryCount == 3 )
						{
							throw _e . getCause ( ) ;
						}
						_setLastGoodEndPoint ( null ) ;
					} finally
					{
						if ( _conn != null )
						{
							_conn . close ( ) ;
						}
					}
					_retryCount ++ ;
				}
			}
		}
		/// <summary>
		/// Uses the "_get_rollbackOnly" attribute getter and reads a single boolean.
		/// </summary>
		public System . Boolean getRollbackOnly ( )
		{
			{
				System . Object requestKey = _getRequestKey ( ) ;
				System . Int32 _retryCount = 0 ;
				while ( true )
				{
					com . sybase . iiop . net . Connection _conn = null ;
					try
					{
						{
							_conn = _connect ( ) ;
							_conn . invoke ( this , "_get_rollbackOnly" ,
						requestKey , _retryCount ) ;
							_conn . forget ( requestKey ) ;
							com . sybase . iiop . net . CdrInputStream _input =
							(
							com . sybase . iiop . net . CdrInputStream
							)
							_conn . getInputStream ( ) ;
							System . String _exceptionType =
							(
							System . String
							)
							_conn . getExceptionType ( ) ;
							if ( _exceptionType != null )
							{
							throw _conn . getSystemException ( ) ;
							}
							System . Boolean _ret =
							(
							System . Boolean
							)
							_input . readBoolean ( ) ;
							return _ret ;
						}
					}
					catch (
					com . sybase . iiop . net . RetryInvokeException _e )
					{
						if ( _retryCount == 3 )
						{
							throw _e . getCause ( ) ;
						}
						_setLastGoodEndPoint ( null ) ;
					} finally
					{
						if ( _conn != null )
						{
							_conn . close ( ) ;
						}
					}
					_retryCount ++ ;
				}
			}
		}
		/// <summary>
		/// Writes the role string, then reads one boolean from the reply.
		/// </summary>
		public System . Boolean isCallerInRole ( System . String p1 )
		{
			{
				System . Object requestKey = _getRequestKey ( ) ;
				System . Int32 _retryCount = 0 ;
				while ( true )
				{
					com . sybase . iiop . net . Connection _conn = null ;
					try
					{
						{
							_conn = _connect ( ) ;
							com . sybase . iiop . net . CdrOutputStream _output
						= ( com . sybase . iiop . net . CdrOutputStream )
						_conn . getOutputStream ( ) ;
							_output . writeString ( p1 ) ;
							_conn . invoke ( this , "isCallerInRole" ,
						requestKey , _retryCount ) ;
							_conn . forget ( requestKey ) ;
							com . sybase . iiop . net . CdrInputStream _input =
							(
							com . sybase . iiop . net . CdrInputStream
							)
							_conn . getInputStream ( ) ;
							System . String _exceptionType =
							(
							System . String
							)
							_conn . getExceptionType ( ) ;
							if ( _exceptionType != null )
							{
							throw _conn . getSystemException ( ) ;
							}
							System . Boolean _ret =
							(
							System . Boolean
							)
							_input . readBoolean ( ) ;
							return _ret ;
						}
					}
					catch (
					com . sybase . iiop . net . RetryInvokeException _e )
					{
						if ( _retryCount == 3 )
						{
							throw _e . getCause ( ) ;
						}
						_setLastGoodEndPoint ( null ) ;
					} finally
					{
						if ( _conn != null )
						{
							_conn . close ( ) ;
						}
					}
					_retryCount ++ ;
				}
			}
		}
		/// <summary>
		/// A void operation: the input stream is fetched but nothing is read, so success means only
		/// that no exception type came back.
		/// </summary>
		public void logDebug ( System . String p1 )
		{
			{
				System . Object requestKey = _getRequestKey ( ) ;
				System . Int32 _retryCount = 0 ;
				while ( true )
				{
					com . sybase . iiop . net . Connection _conn = null ;
					try
					{
						{
							_conn = _connect ( ) ;
							com . sybase . iiop . net . CdrOutputStream _output
						= ( com . sybase . iiop . net . CdrOutputStream )
						_conn . getOutputStream ( ) ;
							_output . writeString ( p1 ) ;
							_conn . invoke ( this , "logDebug" , requestKey ,
						_retryCount ) ;
							_conn . forget ( requestKey ) ;
							com . sybase . iiop . net . CdrInputStream _input =
							(
							com . sybase . iiop . net . CdrInputStream
							)
							_conn . getInputStream ( ) ;
							System . String _exceptionType =
							(
							System . String
							)
							_conn . getExceptionType ( ) ;
							if ( _exceptionType != null )
							{
							throw _conn . getSystemException ( ) ;
							}
							return ;
						}
					}
					catch (
					com . sybase . iiop . net . RetryInvokeException _e )
					{
						if ( _retryCount == 3 )
						{
							throw _e . getCause ( ) ;
						}
						_setLastGoodEndPoint ( null ) ;
					} finally
					{
						if ( _conn != null )
						{
							_conn . close ( ) ;
						}
					}
					_retryCount ++ ;
				}
			}
		}
		/// <summary>
		/// Same shape as logDebug, with the operation name "logError".
		/// </summary>
		public void logError ( System . String p1 )
		{
			{
				System . Object requestKey = _getRequestKey ( ) ;
				System . Int32 _retryCount = 0 ;
				while ( true )
				{
					com . sybase . iiop . net . Connection _conn = null ;
					try
					{
						{
							_conn = _connect ( ) ;
							com . sybase . iiop . net . CdrOutputStream _output
						= ( com . sybase . iiop . net . CdrOutputStream )
						_conn . getOutputStream ( ) ;
							_output . writeString ( p1 ) ;
							_conn . invoke ( this , "logError" , requestKey ,
						_retryCount ) ;
							_conn . forget ( requestKey ) ;
							com . sybase . iiop . net . CdrInputStream _input =
							(
							com . sybase . iiop . net . CdrInputStream
							)
							_conn . getInputStream ( ) ;
							System . String _exceptionType =
							(
							System . String
							)
							_conn . getExceptionType ( ) ;
							if ( _exceptionType != null )
							{
							throw _conn . getSystemException ( ) ;
							}
							return ;
						}
					}
					catch (
					com . sybase . iiop . net . RetryInvokeException _e )
					{
						if ( _retryCount == 3 )
						{
							throw _e . getCause ( ) ;
						}
						_setLastGoodEndPoint ( null ) ;
					} finally
					{
						if ( _conn != null )
						{
							_conn . close ( ) ;
						}
					}
					_retryCount ++ ;
				}
			}
		}
		/// <summary>
		/// Same shape as logDebug, with the operation name "logFatal".
		/// </summary>
		public void logFatal ( System . String p1 )
		{
			{
				System . Object requestKey = _getRequestKey ( ) ;
				System . Int32 _retryCount = 0 ;
				while ( true )
				{
					com . sybase . iiop . net . Connection _conn = null ;
					try
					{
						{
							_conn = _connect ( ) ;
							com . sybase . iiop . net . CdrOutputStream _output
						= ( com . sybase . iiop . net . CdrOutputStream )
						_conn . getOutputStream ( ) ;
							_output . writeString ( p1 ) ;
							_conn . invoke ( this , "logFatal" , requestKey ,
						_retryCount ) ;
							_conn . forget ( requestKey ) ;
							com . sybase . iiop . net . CdrInputStream _input =
							(
							com . sybase . iiop . net . CdrInputStream
							)
							_conn . getInputStream ( ) ;
							System . String _exceptionType =
							(
							System . String
							)
							_conn . getExceptionType ( ) ;
							if ( _exceptionType != null )
							{
							throw _conn . getSystemException ( ) ;
							}
							return ;
						}
					}
					catch (
					com . sybase . iiop . net . RetryInvokeException _e )
					{
						if ( _retryCount == 3 )
						{
							throw _e . getCause ( ) ;
						}
						_setLastGoodEndPoint ( null ) ;
					} finally
					{
						if ( _conn != null )
						{
							_conn . close ( ) ;
						}
					}
					_retryCount ++ ;
				}
			}
		}
		/// <summary>
		/// Same shape as logDebug, with the operation name "logMessage".
		/// </summary>
		public void logMessage ( System . String p1 )
		{
			{
				System . Object requestKey = _getRequestKey ( ) ;
				System . Int32 _retryCount = 0 ;
				while ( true )
				{
					com . sybase . iiop . net . Connection _conn = null ;
					try
					{
						{
							_conn = _connect ( ) ;
							com . sybase . iiop . net . CdrOutputStream _output
						= ( com . sybase . iiop . net . CdrOutputStream )
						_conn . getOutputStream ( ) ;
							_output . writeString ( p1 ) ;
							_conn . invoke ( this , "logMessage" , requestKey ,
						_retryCount ) ;
							_conn . forget ( requestKey ) ;
							com . sybase . iiop . net . CdrInputStream _input =
							(
							com . sybase . iiop . net . CdrInputStream
							)
							_conn . getInputStream ( ) ;
							System . String _exceptionType =
							(
							System . String
							)
							_conn . getExceptionType ( ) ;
							if ( _exceptionType != null )
							{
							throw _conn . getSystemException ( ) ;
							}
							return ;
						}
					}
					catch (
					com . sybase . iiop . net . RetryInvokeException _e )
					{
						if ( _retryCount == 3 )
						{
							throw _e . getCause ( ) ;
						}
						_setLastGoodEndPoint ( null ) ;
					} finally
					{
						if ( _conn != null )
						{
							_conn . close ( ) ;
						}
					}
					_retryCount ++ ;
				}
			}
		}
		/// <summary>
		/// Same shape as logDebug, with the operation name "logWarning".
		/// </summary>
		public void logWarning ( System . String p1 )
		{
			{
				System . Object requestKey = _getRequestKey ( ) ;
				System . Int32 _retryCount = 0 ;
				while ( true )
				{
					com . sybase . iiop . net . Connection _conn = null ;
					try
					{
						{
							_conn = _connect ( ) ;
							com . sybase . iiop . net . CdrOutputStream _output
						= ( com . sybase . iiop . net . CdrOutputStream )
						_conn . getOutputStream ( ) ;
							_output . writeString ( p1 ) ;
							_conn . invoke ( this , "logWarning" , requestKey ,
						_retryCount ) ;
							_conn . forget ( requestKey ) ;
							com . sybase . iiop . net . CdrInputStream _input =
							(
							com . sybase . iiop . net . CdrInputStream
							)
							_conn . getInputStream ( ) ;
							System . String _exceptionType =
							(
							System . String
							)
							_conn . getExceptionType ( ) ;
							if ( _exceptionType != null )
							{
							throw _conn . getSystemException ( ) ;
							}
							return ;
						}
					}
					catch (
					com . sybase . iiop . net . RetryInvokeException _e )
					{
						if ( _retryCount == 3 )
						{
							throw _e . getCause ( ) ;
						}
						_setLastGoodEndPoint ( null ) ;
					} finally
					{
						if ( _conn != null )
						{
							_conn . close ( ) ;
						}
					}
					_retryCount ++ ;
				}
			}
		}
		/// <summary>
		/// Takes no argument and reads no result; the retry and close handling match the other stub
		/// methods.
		/// </summary>
		public void remove ( )
		{
			{
				System . Object requestKey = _getRequestKey ( ) ;
				System . Int32 _retryCount = 0 ;
				while ( true )
				{
					com . sybase . iiop . net . Connection _conn = null ;
					try
					{
						{
							_conn = _connect ( ) ;
							_conn . invoke ( this , "remove" , requestKey ,
						_retryCount ) ;
							_conn . forget ( requestKey ) ;
							com . sybase . iiop . net . CdrInputStream _input =
							(
							com . sybase . iiop . net . CdrInputStream
							)
							_conn . getInputStream ( ) ;
							System . String _exceptionType =
							(
							System . String
							)
							_conn . getExceptionType ( ) ;
							if ( _exceptionType != null )
							{
							throw _conn . getSystemException ( ) ;
							}
							return ;
						}
					}
					catch (
					com . sybase . iiop . net . RetryInvokeException _e )
					{
						if ( _retryCount == 3 )
						{
							throw _e . getCause ( ) ;
						}
						_setLastGoodEndPoint ( null ) ;
					} finally
					{
						if ( _conn != null )
						{
							_conn . close ( ) ;
						}
					}
					_retryCount ++ ;
				}
			}
		}
		/// <summary>
		/// Takes no argument and reads no result. After a retry, the server may see it again under
		/// the same requestKey.
		/// </summary>
		public void setRollbackOnly ( )
		{
			{
				System . Object requestKey = _getRequestKey ( ) ;
				System . Int32 _retryCount = 0 ;
				while ( true )
				{
					com . sybase . iiop . net . Connection _conn = null ;
					try
					{
						{
							_conn = _connect ( ) ;
							_conn . invoke ( this , "setRollbackOnly" ,
						requestKey , _retryCount ) ;
							_conn . forget ( requestKey ) ;
							com . sybase . iiop . net . CdrInputStream _input =
							(
							com . sybase . iiop . net . CdrInputStream
							)
							_conn . getInputStream ( ) ;
							System . String _exceptionType =
							(
							System . String
							)
							_conn . getExceptionType ( ) ;
							if ( _exceptionType != null )
							{
							throw _conn . getSystemException ( ) ;
							}
							return ;
						}
					}
					catch (
					com . sybase . iiop . net . RetryInvokeException _e )
					{
						if ( _retryCount == 3 )
						{
							throw _e . getCause ( ) ;
						}
						_setLastGoodEndPoint ( null ) ;
					} finally
					{
						if ( _conn != null )
						{
							_conn . close ( ) ;
						}
					}
					_retryCount ++ ;
				}
			}
		}
	}
	/// <summary>
	/// Converts object references to and from Context for CDR streams.
	/// </summary>
	public abstract class ContextHelper {
		public static Context read (
			com . sybase . iiop . net . CdrInputStream _input )
		{
			{
				// readObjectRef is given a fresh Context_Stub and its result is returned as the
				// Context.
				Context_Stub _ret = new Context_Stub ( ) ;
				return
				(
					com . sybase . net . server . ejb . util . Context
				)
			_input . readObjectRef ( ( com . sybase . iiop . net . ObjectRef )
						_ret ) ;
			}
		}
		public static void write (
			com . sybase . iiop . net . CdrOutputStream _output ,
			com . sybase . net . server . ejb . util . Context _ref )
		{
			{
				_output . writeObjectRef ( _ref ) ;
			}
		}
		/// <summary>
		/// An object that already implements Context is returned as is. Any other reference is
		/// wrapped in a new Context_Stub that _init points at the same remote object.
		/// </summary>
		public static Context narrow (
			com . sybase . iiop . net . ObjectRef _obj )
		{
			{
				if ( _obj is Context )
				{
					return
					(
						com . sybase . net . server . ejb . util . Context
					)
					_obj ;
				}
				Context_Stub _ret = new Context_Stub ( ) ;
				_ret . _init ( _obj ) ;
				return
				(
					com . sybase . net . server . ejb . util . Context
				)
				_ret ;
			}
		}
	}
	/// <summary>
	/// The stub for ContextHome. create uses the same retry loop as Context_Stub, but its reply
	/// holds an object reference instead of a simple value.
	/// </summary>
	public class ContextHome_Stub : com . sybase . iiop . net . ObjectRef ,
	ContextHome {
		public Context create ( )
		{
			{
				System . Object requestKey = _getRequestKey ( ) ;
				System . Int32 _retryCount = 0 ;
				while ( true )
				{
					com . sybase . iiop . net . Connection _conn = null ;
					try
					{
						{
							_conn = _connect ( ) ;
							_conn . invoke ( this , "create" , requestKey ,
						_retryCount ) ;
							_conn . forget ( requestKey ) ;
							com . sybase . iiop . net . CdrInputStream _input =
							(
							com . sybase . iiop . net . CdrInputStream
							)
							_conn . getInputStream ( ) ;
							System . String _exceptionType =
							(
							System . String
							)
							_conn . getExceptionType ( ) ;
							if ( _exceptionType != null )
							{
							throw _conn . getSystemException ( ) ;
							}
							// ContextHelper.read decodes the returned reference into a
							// Context_Stub, which is how ContextUtil's _beanContext comes into
							// being.
							com . sybase . net . server . ejb . util . Context
							_ret =
							(
							com . sybase . net . server . ejb . util . Context
							)
							com . sybase . net . server . ejb . util .
							ContextHelper . read ( _input ) ;
							return _ret ;
						}
					}
					catch (
					com . sybase . iiop . net . RetryInvokeException _e )
					{
						if ( _retryCount == 3 )
						{
							throw _e . getCause ( ) ;
						}
						_setLastGoodEndPoint ( null ) ;
					} finally
					{
						if ( _conn != null )
						{
							_conn . close ( ) ;
						}
					}
					_retryCount ++ ;
				}
			}
		}
	}
	/// <summary>
	/// Mirrors ContextHelper for ContextHome, building ContextHome_Stub instances.
	/// </summary>
	public abstract class ContextHomeHelper {
		public static ContextHome read (
			com . sybase . iiop . net . CdrInputStream _input )
		{
			{
				ContextHome_Stub _ret = new ContextHome_Stub ( ) ;
				return
				(
					com . sybase . net . server . ejb . util . ContextHome
				)
			_input . readObjectRef ( ( com . sybase . iiop . net . ObjectRef )
						_ret ) ;
			}
		}
		public static void write (
			com . sybase . iiop . net . CdrOutputStream _output ,
			com . sybase . net . server . ejb . util . ContextHome _ref )
		{
			{
				_output . writeObjectRef ( _ref ) ;
			}
		}
		/// <summary>
		/// Returns the object itself when it already implements ContextHome; otherwise it wraps it
		/// in a new ContextHome_Stub.
		/// </summary>
		public static ContextHome narrow (
			com . sybase . iiop . net . ObjectRef _obj )
		{
			{
				if ( _obj is ContextHome )
				{
					return
					(
						com . sybase . net . server . ejb . util . ContextHome
					)
					_obj ;
				}
				ContextHome_Stub _ret = new ContextHome_Stub ( ) ;
				_ret . _init ( _obj ) ;
				return
				(
					com . sybase . net . server . ejb . util . ContextHome
				)
				_ret ;
			}
		}
	}
	/// <summary>
	/// The remote operations Context_Stub implements. Adding a method here needs a matching stub
	/// method with the server's operation name.
	/// </summary>
	public interface Context {
		System . String getCallerPrincipal ( ) ;
		System . Int64 getDbConnection ( System . String p1 ) ;
		System . Boolean getRollbackOnly ( ) ;
		System . Boolean isCallerInRole ( System . String p1 ) ;
		void logDebug ( System . String p1 ) ;
		void logError ( System . String p1 ) ;
		void logFatal ( System . String p1 ) ;
		void logMessage ( System . String p1 ) ;
		void logWarning ( System . String p1 ) ;
		void remove ( ) ;
		void setRollbackOnly ( ) ;
	}
	/// <summary>
	/// The home whose parameterless create is found by reflection in EjbConnection.CreateInstance.
	/// </summary>
	public interface ContextHome {
		Context create ( ) ;
	}
}
