using System;
using System.Globalization;

namespace VALRETIA.SolidEdge.Model
{
    /// <summary>
    /// Reads and writes the attributes of the set named AttributeListName on any Solid Edge object
    /// that has AttributeSets (a model, a dimension, a sheet).
    /// </summary>
    public class SEAttributes
    {
        public string AttributeListName { get; set; }

        public int GetAttributesCount(object seObject)
        {
            dynamic set = FindSet(seObject, AttributeListName);
            return set == null ? 0 : (int)set.Count;
        }

        /// <summary>
        /// Null when the set or the attribute is missing.
        /// </summary>
        public string GetAttributeByName(object seObject, string name)
        {
            dynamic attribute = Find(FindSet(seObject, AttributeListName), name);
            return attribute == null ? null : Convert.ToString(attribute.Value, CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Adds the set and the attribute when they are missing.
        /// </summary>
        public void SetAttributeByName(object seObject, string name, string value)
        {
            dynamic set = FindSet(seObject, AttributeListName) ?? ((dynamic)seObject).AttributeSets.Add(AttributeListName);
            dynamic attribute = Find(set, name) ?? set.Add(name);
            attribute.Value = value;
        }

        public void DeleteAttributeSetByName(object seObject, string setName)
        {
            if (FindSet(seObject, setName) != null)
            {
                ((dynamic)seObject).AttributeSets.Remove(setName);
            }
        }

        static object FindSet(object seObject, string setName)
        {
            foreach (dynamic set in ((dynamic)seObject).AttributeSets)
            {
                if (set.SetName == setName)
                {
                    return set;
                }
            }
            return null;
        }

        static object Find(dynamic set, string name)
        {
            if (set != null)
            {
                foreach (dynamic attribute in set)
                {
                    if (attribute.Name == name)
                    {
                        return attribute;
                    }
                }
            }
            return null;
        }
    }
}
