using System;
using System.Reflection;

namespace LANTAVIA.Libraries.Core
{
    /// <summary>
    /// A value object that can stand without content: Construct creates the content, Destruct drops it.
    /// </summary>
    public interface INullableType
    {
        bool IsNull { get; }
        bool Construct();
        void Destruct();
    }

    /// <summary>
    /// A set of flags addressed by bit position (0 to 63).
    /// </summary>
    public class CBitmask
    {
        private ulong m_Bits;

        public bool IsSet(int aBit)
        {
            return (m_Bits & (1UL << aBit)) != 0;
        }

        public void Set(int aBit, bool abValue)
        {
            if (abValue)
                m_Bits |= 1UL << aBit;
            else
                m_Bits &= ~(1UL << aBit);
        }
    }

    /// <summary>
    /// Reads the descriptive attributes of an assembly; a missing attribute reads as an empty string.
    /// </summary>
    public class CAssemblyInfoReader
    {
        private readonly Assembly m_Assembly;

        public CAssemblyInfoReader(Assembly aAssembly)
        {
            m_Assembly = aAssembly;
        }

        private T GetAttribute<T>() where T : Attribute
        {
            return (T)Attribute.GetCustomAttribute(m_Assembly, typeof(T));
        }

        public string Product
        {
            get { return GetAttribute<AssemblyProductAttribute>()?.Product ?? string.Empty; }
        }

        public string Title
        {
            get { return GetAttribute<AssemblyTitleAttribute>()?.Title ?? string.Empty; }
        }

        public string Company
        {
            get { return GetAttribute<AssemblyCompanyAttribute>()?.Company ?? string.Empty; }
        }

        public string Version
        {
            get { return m_Assembly.GetName().Version.ToString(); }
        }
    }
}
