/*
 * Keeps an ordered list of name/value pairs whose names are stored lowercase, so lookups ignore
 * case. The string indexer looks a name up through GetIndex and, when it is absent, appends a new
 * pair with an empty value, so merely reading an unknown name grows the collection. Callers then
 * set Value on the returned item. Add lowercases the incoming item's name in place and does not
 * reject duplicates.
 */
namespace Veltalix.Data
{
    public class StructureCollection : System.Collections.Generic.ICollection<StructureItem>
    {
        System.Collections.Generic.List<StructureItem> gItem;
        public StructureCollection()
        {
            gItem = new System.Collections.Generic.List<StructureItem>();
        }
        public StructureItem this[int index]
        {
            get
            {
                return gItem[index];
            }
        }
        public StructureItem this[string name]
        {
            get
            {
                name = name.ToLower();
                int index = GetIndex(name);
                if (index >= 0) return gItem[index];
                else
                {
                    // The new item is returned after being added, so assigning its Value changes
                    // the entry held by the collection.
                    StructureItem item = new StructureItem();
                    item.Name = name;
                    item.Value = "";
                    gItem.Add(item);
                    return item;
                }
            }
        }
        public int GetIndex(string name)
        {
            // Lowercasing matches the names stored by Add and the indexer. The search is linear
            // and returns the first match, so a duplicate added later is never found here.
            name = name.ToLower();
            for (int i = 0; i < gItem.Count; i++)
            {
                if (gItem[i].Name == name)
                {
                    return i;
                }
            }
            return -1;
        }

        #region ICollection<StructureItem> 成员

        public void Add(StructureItem item)
        {
            // Changes the caller's own object, and a null Name throws before anything is added.
            item.Name = item.Name.ToLower();
            gItem.Add(item);
        }

        public void Clear()
        {
            gItem.Clear();
        }

        /// <summary>
        /// StructureItem does not override Equals, so this compares object references, not names or
        /// values.
        /// </summary>
        public bool Contains(StructureItem item)
        {
            return gItem.Contains(item);
        }

        public void CopyTo(StructureItem[] array, int arrayIndex)
        {
            gItem.CopyTo(array, arrayIndex);
        }

        public int Count
        {
            get { return gItem.Count; }
        }

        public bool IsReadOnly
        {
            get { return false; }
        }

        public bool Remove(StructureItem item)
        {
            return gItem.Remove(item);
        }

        #endregion

        #region IEnumerable<StructureItem> 成员

        public System.Collections.Generic.IEnumerator<StructureItem> GetEnumerator()
        {
            return gItem.GetEnumerator();
        }

        #endregion

        #region IEnumerable 成员

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return gItem.GetEnumerator();
        }

        #endregion
    }
    public class StructureItem
    {
        private string gName, gValue;
        public StructureItem()
        {
            gName = "";
            gValue = "";
        }
        /// <summary>
        /// Setting Name directly skips lowercasing, so an item renamed with capitals after being
        /// added no longer matches GetIndex.
        /// </summary>
        public string Name
        {
            get
            {
                return gName;
            }
            set
            {
                gName = value;
            }
        }
        public string Value
        {
            get
            {
                return gValue;
            }
            set
            {
                gValue = value;
            }
        }
    }
}
