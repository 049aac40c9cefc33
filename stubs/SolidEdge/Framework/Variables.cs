// Stand-in for Solid Edge, not the product itself: it lets the project's code run without the CAD system.
using System.Linq;
using System.Text.RegularExpressions;
using SolidEdgeFrameworkSupport_VALRETIA;

namespace SolidEdgeFramework_VALRETIA
{
    /// <summary>
    /// The part's variable table; it holds the dimensions, found by name or system name.
    /// </summary>
    public class Variables : ItemCollection<Dimension>
    {
        public object Query(string pattern, object namedBy = null, VariableVarType varType = VariableVarType.SeVariableVarTypeBoth, bool caseInsensitive = false)
        {
            Regex match = new Regex("^" + Regex.Escape(pattern).Replace(@"\*", ".*").Replace(@"\?", ".") + "$",
                caseInsensitive ? RegexOptions.IgnoreCase : RegexOptions.None);
            VariableList list = new VariableList();
            list.Items.AddRange(Items.Where(d => match.IsMatch(d.Name) || match.IsMatch(d.SystemName)));
            return list;
        }

        public object Translate(string name)
        {
            return Items.FirstOrDefault(d => d.Name == name || d.SystemName == name);
        }
    }
}
