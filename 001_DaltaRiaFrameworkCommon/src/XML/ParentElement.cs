/*
 * Holds a typed list of ChildElement on top of CollectionBase. It is used as each element's child
 * list and is enumerated by the recursive walkers.
 */
using System.Collections;


namespace DaltaRia.Framework.Common.XML
{
	/// <summary>
	/// Summary description for ParentElement.
	/// </summary>
	public class ParentElement : CollectionBase
	{

		public ParentElement()
		{
		}

		public void Add(ChildElement se)
		{
			
			List.Add(se);
			
		}

		/// <summary>
		/// Casts the stored object back to ChildElement. An out-of-range index throws.
		/// </summary>
		public ChildElement Item(int index)
		{
			return (ChildElement) List[index];
		}
		

		public object[] ToArray()
		{

			object[] returnList = new object[List.Count];

			for (int i=0 ; i < List.Count; i++ )
			{
				returnList[i] = List[i];
			}

			return returnList;

		}
		
	}
}
