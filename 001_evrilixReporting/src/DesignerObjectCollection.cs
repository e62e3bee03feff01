/*
 * Keeps an ordered list of DesignerObject items on top of CollectionBase, whose untyped List does
 * the storing and searching while each member here only accepts or casts to DesignerObject. The
 * typed GetEnumerator hands out a nested enumerator that wraps the list's own enumerator and casts
 * each Current, so foreach over the collection yields DesignerObject values without extra casts.
 */
using System;
using System.Runtime.CompilerServices;
using System.Collections;

namespace evrilix.Reporting
{

	public class DesignerObjectCollection : CollectionBase
	{            
        public DesignerObject this[int index] 
        {
			get
			{
				// Only the upper bound is checked here: with Count 3, index 3 gives 3 > 2 and
				// throws IndexOutOfRangeException; other bad indexes are left to List.
				if(index > List.Count-1)
				{
					throw new IndexOutOfRangeException();
				}
				
				return (DesignerObject)List[index];			
			}
			set
			{
				List[index] = value;
			}
        }

        /// <summary>
        /// Returns the position the item was stored at, as reported by List.Add.
        /// </summary>
        public int Add(DesignerObject value)
        {
            return(this.List.Add(value));
        }

        public void AddRange(DesignerObject[] value) 
        {
            for (int i = 0; (i < value.Length); i = (i + 1)) 
            {
                this.Add(value[i]);
            }
        }
        
        public void AddRange(DesignerObjectCollection value) 
        {
            // Items go in one at a time through Add, so they keep the source order and land after
            // any existing items.
            for (int i = 0; (i < value.Count); i = (i + 1)) 
 			{
                this.Add(value[i]);
            }
        }

        public bool Contains(DesignerObject value) 
        {
            return(this.List.Contains(value));
        }
        
        public void CopyTo(DesignerObject[] array, int index) 
        {
            this.List.CopyTo(array, index);
        }
        
        public int IndexOf(DesignerObject value) 
 		{
            return(this.List.IndexOf(value));
        }
        
        public void Insert(int index, DesignerObject value) 
        {
            this.List.Insert(index, value);
        }
        

        

        /// <summary>
        /// Hides CollectionBase.GetEnumerator so foreach over this type binds to the typed
        /// enumerator.
        /// </summary>
        new public DesignerObjectEnumerator GetEnumerator() 
        {
            return new DesignerObjectEnumerator(this);
        }
        
        public void Remove(DesignerObject value)
        {
            this.List.Remove(value);
        }


        public class DesignerObjectEnumerator : object, IEnumerator 
        {
            private IEnumerator baseEnumerator;
            private IEnumerable temp;
            
            public DesignerObjectEnumerator(DesignerObjectCollection mappings) 
            {
                // The cast to IEnumerable reaches CollectionBase's enumerator over the inner list,
                // not the hiding typed GetEnumerator, so no second wrapper is built.
                this.temp = ((IEnumerable)(mappings));
                this.baseEnumerator = temp.GetEnumerator();
            }

            public DesignerObject Current 
            {
                get { return ((DesignerObject)(baseEnumerator.Current)); }
            }
            
            object IEnumerator.Current 
            {
                get { return baseEnumerator.Current; }
            }
            
            public bool MoveNext() 
            {
                return baseEnumerator.MoveNext();
            }
            
            bool IEnumerator.MoveNext()
            {
                return baseEnumerator.MoveNext();
            }
            
            public void Reset()
            {
                baseEnumerator.Reset();
            }
            
            void IEnumerator.Reset()
            {
                baseEnumerator.Reset();
            }
        }
	}
}
