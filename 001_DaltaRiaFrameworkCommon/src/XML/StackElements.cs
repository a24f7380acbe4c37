/*
 * Builds a ChildElement tree from an XmlTextReader in one forward pass. A stack holds the
 * currently open elements. Each new element is attached to the element on top of the stack and is
 * then pushed unless it is empty. An EndElement pops the stack. Text and CDATA are stored on the
 * most recently opened element. The first element read becomes the root that is returned.
 */
using System;
using System.Collections;
using System.Xml;

namespace DaltaRia.Framework.Common.XML
{
	/// <summary>
	/// Summary description for StackElements.
	/// </summary>
	public class StackElements
	{
		
		private XmlTextReader Reader;
		private Stack elements;
		private ChildElement currentElement;
		private ChildElement rootElement;

		#region non-web public functionalities
		public StackElements()
		{
			elements = new Stack();
			currentElement = null;
		}

		#endregion


		#region -> Start - Parsing the XML file but read childElement nodeType only...
		public ChildElement parse(XmlTextReader reader )
		{
			ChildElement se = null;
			Reader = reader;

			// Read returns false at the end of the input, and NodeType is then None, so the last
			// pass through the loop matches no case.
			while (!reader.EOF)
			{
				reader.Read();

				switch (reader.NodeType)
				{
					
					case XmlNodeType.Element:
						se = new ChildElement(reader.LocalName);
						currentElement = se;
		
						// The root is pushed even when it is empty. For well-formed input, the
						// stack is empty only before the first element.
						if(elements.Count == 0)
						{
							rootElement = se;
							elements.Push(se);
						}
						else
						{
							ChildElement parent = (ChildElement)elements.Peek();
							parent.ChildElements.Add(se);
		
							// An empty element such as <a/> produces no EndElement node. Pushing
							// it would cause a later pop to remove the wrong parent.
							if(!reader.IsEmptyElement)
								elements.Push(se);
						}

						if(reader.HasAttributes)
						{
							
							// Moving onto attributes leaves the reader on the last attribute. The
							// next Read still advances to the node that follows the element.
							while(reader.MoveToNextAttribute())
							{
								
								currentElement.setAttribute(reader.Name, reader.Value);
								
							}
						}
						break;
						
					case XmlNodeType.Attribute:
						se.setAttribute(reader.Name, reader.Value);
						break;						
						
					case XmlNodeType.EndElement:
						elements.Pop();
						break;
						
					case XmlNodeType.Text:
						// Text goes to the most recently opened element and replaces any earlier
						// text. For example, in <a><b/>tail</a>, b's Text becomes "tail".
						currentElement.Text = reader.Value;
						break;
						
					case XmlNodeType.CDATA:
						currentElement.Text = reader.Value;
						break;
						
				}
			}

			// The result is null when the input contains no element.
			return rootElement;

		}
		#endregion
		

	}
}
