/*
 * Creates a contract object by reflection. GetContract loads an assembly by name, asks
 * GetClassImplementingContract for a concrete public class that implements the requested contract
 * interface, and constructs it with the given context as the only constructor argument. Each
 * failure along the way, including type loader errors, is logged and yields null rather than an
 * exception.
 */
using System;
using System.Reflection;
using HMI.Core;
using HMI.Core.Infrastructure.Interfaces;

namespace HMI.Runtime.Utils
{
    public class HmiContractProvider : IHmiContractProvider
    {
        #region Constructors
        /// <summary>
        /// Creates new HMI Contract provider.
        /// </summary>
        public HmiContractProvider()
        {
        }
        #endregion

        #region IHmiContractProvider

        public IHmiContract GetContract(Type contractType, IHmiContractContext context, string assemblyName)
        {
            // Null is what the caller gets for a null contractType, for an assembly with no
            // matching class, for a class not assignable to IHmiContract (the as cast), or for any
            // exception.
            IHmiContract contract = null;

            if (contractType != null)
            {
                try
                {
                    // Assembly.Load takes an assembly display name, not a file path.
                    Assembly assembly = Assembly.Load(assemblyName);
                    if (assembly != null)
                    {
                        Type implementingType = GetClassImplementingContract(assembly, contractType);

                        if (implementingType != null)
                        {
                            // The class needs a public constructor that accepts the context;
                            // otherwise CreateInstance throws and the catch below logs it. An
                            // exception thrown inside the constructor arrives wrapped, which is
                            // why the inner exception is logged too.
                            contract = Activator.CreateInstance(implementingType, context) as IHmiContract;
                        }
                    }
                }
                catch (Exception ex)
                {
                    Logger.Error("GetContract", ex);
                    Logger.Error("GetContract inner exception", ex.InnerException);

                    // ReflectionTypeLoadException lists each type that failed to load in
                    // LoaderExceptions, so each one is logged separately.
                    if (ex is ReflectionTypeLoadException)
                    {
                        foreach (Exception ex2 in (ex as ReflectionTypeLoadException).LoaderExceptions)
                        {
                            Logger.Error("GetContract loader exception:", ex2);
                        }
                    }
                }
            }

            return contract;
        }

        #endregion

        #region Reflection

        /// <summary>
        /// Gets first class in assembly which inherits from contract and can be initialized by context.
        /// </summary>
        /// <param name="assembly">Reference to file where to search for class.</param>
        /// <param name="contractType">Type of contract to implement.</param>
        /// <returns>First class in assembly which inherits from contract and can be initialized by context or null.</returns>
        private Type GetClassImplementingContract(Assembly assembly, Type contractType)
        {
            try
            {
                // The first match in the order GetTypes returns wins, so an assembly with two
                // implementing classes yields whichever is listed first.
                foreach (Type type in assembly.GetTypes())
                {
                    if (type.IsClass && !type.IsAbstract && !type.IsNotPublic)
                    {
                        Type[] ifaces = type.GetInterfaces();
                        foreach (Type iface in ifaces)
                        {
                            // IsAssignableFrom also matches an interface that extends the
                            // contract, so a class implementing only a derived interface is
                            // accepted too.
                            if (contractType.IsAssignableFrom(iface))
                            {
                                return type;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Error("GetClassImplementingContract", ex);
                Logger.Error("GetClassImplementingContract inner exception", ex.InnerException);

                if (ex is ReflectionTypeLoadException)
                {
                    foreach (Exception ex2 in (ex as ReflectionTypeLoadException).LoaderExceptions)
                    {
                        Logger.Error("GetClassImplementingContract loader exception:", ex2);
                    }
                }
            }
            // Reached when nothing matches or when GetTypes throws.
            return null;
        }
        #endregion
    }
}
