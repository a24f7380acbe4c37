/*
 * Represents one XML element as a tag name, a text value, a string attribute map and a
 * ParentElement of nested children. StackElements builds trees of these nodes, and GPXMLParser
 * walks them.
 */
using System;
using System.Collections.Specialized;

namespace DaltaRia.Framework.Common.XML
{
	/// <summary>
	/// Summary description for ChildElement.
	/// </summary>
	public class ChildElement
	{	
		
		private string tagName;
		private string text;
		private StringDictionary attributes;
		private ParentElement SubElements;

		public ChildElement(string tagName)
		{
			this.tagName = tagName;
			attributes = new StringDictionary();
			SubElements = new ParentElement();
			text = "";
		}


		public string TagName
		{
			get{ return tagName;}
			set{ tagName = value;}
		}

		public string Text
		{
			get{ return text;}
			set{ text = value;}
		}

		public ParentElement ChildElements
		{
			
			get { return SubElements; }

		}

		public StringDictionary Attributes
		{
			get{ return attributes;}

		}

		
		/// <summary>
		/// Returns null when the attribute is absent. StringDictionary lowercases its keys, so the
		/// lookup ignores case.
		/// </summary>
		public string Attribute(string name)
		{ 
		
			return attributes[name];
			
		}

		/// <summary>
		/// Add throws ArgumentException when the name is already present, compared
		/// case-insensitively.
		/// </summary>
		public void setAttribute(string name, string value)
		{ 
		
			attributes.Add(name,value);
			
		}

	}
}
