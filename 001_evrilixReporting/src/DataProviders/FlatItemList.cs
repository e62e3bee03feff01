/*
 * Keeps FlatItem entries in a list and finds them by TableName with exact, case-sensitive string
 * comparison. AddItem inserts at the front, so lookups meet the newest entry first.
 */
using System.Collections.Generic;
using System.Xml.XPath;

namespace evrilix.Reporting.DataProviders
{
    internal sealed class FlatItemList : List<FlatItem>
    {
        public void AddItem(string itemName, XPathNavigator parentItem, string navigationId)
        {
            // Index 0 puts the newest entry first; the same name may be added more than once.
            Insert(0, new FlatItem { TableName = itemName, ParentItem = parentItem, NavigationId = navigationId });
        }

        /// <summary>
        /// Removes only the first match, which is the entry most recently added through AddItem; an
        /// unknown name is ignored.
        /// </summary>
        public void RemoveItem(string itemName)
        {
            FlatItem flatItem = null;
            foreach (FlatItem item in this)
            {
                if (item.TableName == itemName)
                {
                    flatItem = item;
                    break;
                }
            }

            if (flatItem != null)
            {
                Remove(flatItem);
            }
        }

        public bool ContainsItem(string itemName)
        {
            foreach (FlatItem item in this)
            {
                if (item.TableName == itemName)
                {
                    return true;
                }
            }

            return false;
        }
    }
}
