using System;
using System.Text.RegularExpressions;

namespace Jallavik.Shared.Common
{
    /// <summary>
    /// Attribute class which marks an enumeration to store its label into the registry with that name.
    /// </summary>
    /// <remarks><para>
    ///   The attribute has the ability to store two values: key name and key subkey.
    ///   Depending on the ctor the subkey will be empty or explicitly set.
    ///   </para>
    ///   <para>
    ///   A key name and a key subkey can be specified at the same time using the following syntax:
    ///   <code>(Pseudo-Code/Regex) {~+~SUBKEY:SubKey~+~NAME:KeyName}</code>
    ///   </para>
    /// </remarks>
    /// <example>Example on how to use it:
    /// <code>
    /// public class EnumContainer
    /// {
    ///     public enum En_Example
    ///     {
    ///         [ERegKeyName("MyFirst")]
    ///         First = 0,
    ///         [ERegKeyName("MySecond","Excellent")]
    ///         Second = 1,
    ///         [ERegKeyName("~+~SUBKEY:Excellent~+~NAME:MySecond")]
    ///         Third = 2
    ///     }
    /// }
    ///
    /// class Program
    /// {
    ///     private static void Main(string[] args)
    ///     {
    ///         var aliases = from field in typeof(EnumContainer.En_Example).GetFields()
    ///                       where Attribute.IsDefined(field, typeof (ERegKeyName))
    ///                       select (ERegKeyName)Attribute.GetCustomAttribute(field,typeof (ERegKeyName));
    ///        foreach (var eRegKeyName in aliases)
    ///        {
    ///            Console.WriteLine(eRegKeyName.GetKeyForElement().ToString());
    ///        }
    ///     }
    /// }
    /// 
    /// /*
    ///  * OUTPUT:
    ///  * ~+~SUBKEY:~+~NAME:MyFirst
    ///  * ~+~SUBKEY:Excellent~+~NAME:MySecond
    ///  * ~+~SUBKEY:Excellent~+~NAME:MySecond
    ///  */
    /// </code>
    /// </example>
    [AttributeUsage(AttributeTargets.All)]
    public class ERegKeyName : Attribute
    {
        /// <summary>
        /// Gets Name of registry key.
        /// </summary>
        /// <value>
        /// The s name.
        /// </value>
        public String sName { get; private set; }
        /// <summary>
        /// Gets Subkey of registry key.
        /// </summary>
        /// <value>
        /// The s sub key.
        /// </value>
        public String sSubKey { get; private set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="ERegKeyName"/> class.
        /// </summary>
        /// <param name="_sName">Name of the key.</param>
        public ERegKeyName(String _sName):this(_sName, null)
        {}

        /// <summary>
        /// Initializes a new instance of the <see cref="ERegKeyName"/> class.
        /// </summary>
        /// <param name="_sName">Name of the key.</param>
        /// <param name="_sSubKey">The sub key.</param>
        /// <exception cref="System.ArgumentNullException"></exception>
        public ERegKeyName(String _sName, String _sSubKey)
        {
            // Whitespace-only names are rejected too, not just null or empty ones.
            if (string.IsNullOrWhiteSpace(_sName))
            {
                throw new ArgumentNullException(_sName, "Name must not be empty");
            }
            // Null or whitespace-only subkeys become empty, so the Trim below never sees null and
            // bHasSubKey reports false.
            if (string.IsNullOrWhiteSpace(_sSubKey))
            {
                _sSubKey = string.Empty;
            }

            sName = _sName.Trim();
            // Spaces are removed anywhere in the subkey and forward slashes become backslashes,
            // the registry path separator. For example, " Foo / Bar " becomes "Foo\Bar".
            sSubKey = _sSubKey.Trim().Replace(" ","").Replace("/","\\");

            // The combined form is recognised only when the trimmed name begins with the prefix.
            // Otherwise the name is taken literally.
            if (sName.IndexOf("~+~SUBKEY:") == 0)
            {
                SetElementFromKey(_sName);
            }
        }

        /// <summary>
        /// Determines whether this instance has a sub key.
        /// </summary>
        /// <returns>
        ///   <c>true</c> if this instance has a sub key; otherwise, <c>false</c>.
        /// </returns>
        public Boolean bHasSubKey
        {
            get
            {
                return !string.IsNullOrWhiteSpace(sSubKey);
            }
        }

        /// <summary>
        /// Gets the actual representation of this attribute as registry key for an element.
        /// </summary>
        /// <returns>Registry key name.</returns>
        public string GetKeyForElement()
        {
            // This is the same layout the constructor parses, so passing the result back in yields
            // the same subkey and name. An empty subkey gives "~+~SUBKEY:~+~NAME:MyFirst".
            string sReturn = string.Format("~+~SUBKEY:{0}~+~NAME:{1}", sSubKey, sName);
            return sReturn;
        }

        /// <summary>
        /// Sets the element from key name.
        /// </summary>
        /// <param name="sKey">The key.</param>
        private void SetElementFromKey(string sKey)
        {
            // The subkey group is greedy, so the split happens at the last "~+~NAME:" in the
            // string. For example, "~+~SUBKEY:Excellent~+~NAME:MySecond" gives subkey "Excellent"
            // and name "MySecond".
            var compiledRegex = new Regex(@"^(\~\+\~SUBKEY\:(?<subkey>(.*)?))(\~\+\~NAME\:(?<regkey>(.+)?))$", System.Text.RegularExpressions.RegexOptions.IgnorePatternWhitespace);
            System.Text.RegularExpressions.Match match = compiledRegex.Match(sKey);
            // Without a match, the values set by the constructor stay, so the whole combined
            // string remains the name.
            if (!match.Success)
            {
                return;
            }

            sSubKey = match.Groups["subkey"].Value;
            sName = match.Groups["regkey"].Value;
        }
    }
}
