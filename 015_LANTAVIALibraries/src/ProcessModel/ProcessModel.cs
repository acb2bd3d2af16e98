using System.Text;
using System.Text.RegularExpressions;

namespace LANTAVIA.Libraries.ProcessModel
{
    /// <summary>
    /// An object of the process model that selections find by its name.
    /// </summary>
    public interface IProcessObject
    {
        string Name { get; }
    }

    /// <summary>
    /// A condition of a selection. An empty condition takes no part in the selection.
    /// </summary>
    public interface IProcessObjectSelectCondition
    {
        bool IsEmpty { get; }
        bool Execute(IProcessObject aObject);
    }

    /// <summary>
    /// A regular expression pattern; the empty pattern matches everything.
    /// </summary>
    public class CRegExPattern
    {
        public static readonly CRegExPattern All = new CRegExPattern(string.Empty);

        public CRegExPattern(string aPattern)
        {
            Pattern = aPattern ?? string.Empty;
        }

        public string Pattern { get; }

        /// <summary>
        /// A character class of the given characters, e.g. "VM" gives "[VM]".
        /// </summary>
        public static CRegExPattern FormatClass(string aCharacters)
        {
            var lClass = new StringBuilder("[");
            foreach (char c in aCharacters ?? string.Empty)
            {
                if (c == '\\' || c == ']' || c == '[' || c == '^' || c == '-')
                    lClass.Append('\\');
                lClass.Append(c);
            }
            return new CRegExPattern(lClass.Append(']').ToString());
        }
    }

    /// <summary>
    /// Selects process objects whose name matches a regular expression.
    /// </summary>
    public class CProcessSelectRegEx : IProcessObjectSelectCondition
    {
        private readonly Regex m_Regex;

        public CProcessSelectRegEx(CRegExPattern aPattern)
        {
            Pattern = aPattern;
            m_Regex = new Regex(aPattern.Pattern);
        }

        public CProcessSelectRegEx(string astrPattern) : this(new CRegExPattern(astrPattern))
        {
        }

        public CRegExPattern Pattern { get; }

        public virtual bool IsEmpty
        {
            get { return Pattern.Pattern.Length == 0; }
        }

        public virtual bool Execute(IProcessObject aObject)
        {
            return IsMatch(aObject.Name);
        }

        public bool IsMatch(string astrValue)
        {
            return m_Regex.IsMatch(astrValue ?? string.Empty);
        }
    }
}
