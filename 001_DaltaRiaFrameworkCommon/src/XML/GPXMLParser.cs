/*
 * Parses an XML file into a ChildElement tree with StackElements and then walks the tree
 * depth-first. In search mode it returns one value. In load mode it fills a caller's Hashtable
 * with key/value attribute pairs. The walk state lives in thread-static fields, and the public
 * entry points must reset those fields before each walk because they persist between calls on the
 * same thread. Every exception is logged through the shared file logger and swallowed. Callers
 * therefore get "" or a partly filled table rather than an error.
 */
using System;
using System.Xml;
using System.Collections;
using DaltaRia.Framework.Common.Logging;
using DaltaRia.Framework.Common.Constants;
using DaltaRia.Framework.Common.Data;
using DaltaRia.Framework.Core.Logger;


namespace DaltaRia.Framework.Common.XML
{
	/// <summary>
	/// Summary description for XMLParser.
	/// </summary>
	public class GPXMLParser
	{

		private static ILogger oLog = LoggerFactory.getLogger(LoggerImpType.FILE_LOGGER);
		
		public GPXMLParser()
		{
		}

		
		// Each thread keeps its own search state, so requests parsing at once don't share it.
		[ThreadStatic] private static bool m_bStopSearch;
		/// <summary>
		/// True when an element tag name was given. It selects matching by tag and key attribute
		/// over matching by attribute name.
		/// </summary>
		[ThreadStatic] private static bool m_bCheckForElem;
		/// <summary>
		/// Set once load mode has seen its first matching element. From then on, the first
		/// non-matching element ends the walk.
		/// </summary>
		[ThreadStatic] private static bool m_bIsTag;
		
		[ThreadStatic] private static string m_KeyName;
		[ThreadStatic] private static string m_KeyValue;

		/// <summary>
		/// Searches the subtree rooted at se and writes the first hit into MatchValue. It then sets
		/// m_bStopSearch, which lets every level of the recursion unwind without visiting further
		/// children.
		/// </summary>
		private static void XMLParserReadOnly(ChildElement se, int depth, string ElemTagName,
			string AttrTagKey, ref string MatchValue)
		{
			
			try
			{
				if (!m_bStopSearch)
				{
					
					if (!m_bCheckForElem)
					{
						// Attribute mode finds the first element that has an attribute named
						// AttrTagKey, ignoring case. The value attribute is indirect here: it
						// names another attribute on that element, and that attribute's value is
						// the result. If the named attribute is missing, ToString throws, the
						// exception is logged, and the walk continues with the next sibling.
						foreach (string AttrTag in se.Attributes.Keys)
						{
							if (AttrTag.ToLower() == AttrTagKey.ToLower())
							{
								m_KeyName = AttrTag;
								m_KeyValue = se.Attribute(DataConstants.XMLSEARCH_VALUE_ATTR);

								if (m_KeyName == null) {m_KeyName = "";}
								if (m_KeyValue == null) {m_KeyValue = "";}
						
								MatchValue = se.Attribute(m_KeyValue).ToString();

								m_bStopSearch = true;
								break;
							}
						}
					}
					else 
					{
					
						// Element mode matches the tag name ignoring case. It then compares the
						// element's key attribute with AttrTagKey. For example, ElemTagName "item"
						// and AttrTagKey "title" match an <item> whose key attribute is "Title",
						// and the result is that element's value attribute.
						if (se.TagName.ToLower() == ElemTagName.ToLower())
						{
							m_KeyName = se.Attribute(DataConstants.XMLSEARCH_KEY_ATTR);
							m_KeyValue = se.Attribute(DataConstants.XMLSEARCH_VALUE_ATTR);

							if (m_KeyName == null) {m_KeyName = "";}
							if (m_KeyValue == null) {m_KeyValue = "";}

							if (m_KeyName.ToLower() == AttrTagKey.ToLower())
							{
								MatchValue = m_KeyValue;

								m_bStopSearch = true;
							}
						}
					}


					if (se.ChildElements.Count > 0) 
					{
						depth ++;

						// Children are visited in document order. Checking the flag before each
						// child stops the walk right after a hit deep inside an earlier sibling.
						foreach(ChildElement childEle in se.ChildElements) 
						{
							if (m_bStopSearch)
							{
								break;
							}
							XMLParserReadOnly(childEle, depth, ElemTagName, AttrTagKey, ref MatchValue);
							
						}

						depth -=1;

					}

				}
			}
			catch (Exception e)
			{
				
				oLog.log(LogType.LOG_ERROR, e.Source, e.Message, ref e);

			}
		}
		
		
		/// <summary>
		/// An empty ElemTagName selects attribute mode. The method returns "" when nothing matches
		/// or when loading or parsing fails.
		/// </summary>
		public static string XMLParserSearch(string InputFilename, string ElemTagName,string AttrTagKey)
		{
			
			string returnValue = "";
			
			
			XmlTextReader Rdr = null;
			StackElements parser;
			ChildElement se;
			int iStartingDepth = 48;
			se = new ChildElement("junk");

		
			try
			{
				Rdr = new XmlTextReader(InputFilename);
				// With no resolver, external DTDs and entities are not fetched while the file is
				// read.
				Rdr.XmlResolver = null;

				parser = new StackElements();
				se = parser.parse(Rdr);
				// The whole tree is built before the search starts, so the file can be closed at
				// this point. Closing it again in finally has no further effect.
				Rdr.Close();

				if (ElemTagName.Length > 0 )
				{
					m_bCheckForElem = true;
				}
				else 
				{
					m_bCheckForElem = false;
				}
				
				m_bStopSearch = false;
				
				XMLParserReadOnly(se, iStartingDepth, ElemTagName, AttrTagKey, ref returnValue);
				return returnValue;
			}
			catch (Exception sayError)
			{
				oLog.log(LogType.LOG_ERROR, sayError.Source, sayError.Message, ref sayError);
				return "";
			}
			finally
			{
				
				parser = null;
				if (Rdr != null) Rdr.Close();
				Rdr = null;
				se  = null;
			}
			
		}


		/// <summary>
		/// Always returns "". The results arrive only through HashLoad, which must be non-null.
		/// </summary>
		public static string XMLParserLoad(string InputFilename, string ElemTagName, ref Hashtable HashLoad)		
		{

			
			String sReturnValue = "";
			
			
			XmlTextReader Rdr = null;
			StackElements parser;
			ChildElement se;
			int iStartingDepth = 48;
			se = new ChildElement("junk");


			try
			{

				Rdr = new XmlTextReader(InputFilename);
				Rdr.XmlResolver = null;

				parser = new StackElements();
				se = parser.parse(Rdr);
				Rdr.Close();


				if (ElemTagName.Length > 0 )
				{
					m_bCheckForElem = true;
				}
				else 
				{
					m_bCheckForElem = false;
				}


				m_bStopSearch = false;
				// Both flags are cleared before the walk. Without this, a stop left over from an
				// earlier call on this thread would make the walk return at once.
				m_bIsTag = false;

				XMLParserTagLoad(se, iStartingDepth, ElemTagName, ref HashLoad);
				
				
				return sReturnValue;
			}
			catch (Exception sayError)
			{
				oLog.log(LogType.LOG_ERROR, sayError.Source, sayError.Message, ref sayError);
				return "";
			}
			finally
			{

				parser = null;
				if (Rdr != null) Rdr.Close();
				Rdr = null;
				se  = null;
			}
		}


		/// <summary>
		/// Adds the key and value attributes of every element tagged ElemTagName that is visited
		/// before the run of matches breaks. For example, with root children
		/// &lt;x/&gt;&lt;x/&gt;&lt;y/&gt;&lt;x/&gt;, the first two are added, &lt;y&gt; stops the
		/// walk, and the last &lt;x&gt; is never seen.
		/// </summary>
		private static void XMLParserTagLoad(ChildElement se, int depth, string ElemTagName, ref Hashtable HashLoad)
		{
			
			try
			{
				

				if (!m_bStopSearch)
				{
					if (se.TagName.ToLower() == ElemTagName.ToLower())
					{
					
						if (!m_bIsTag) { m_bIsTag = true; }

						m_KeyName = se.Attribute(DataConstants.XMLSEARCH_KEY_ATTR);
						m_KeyValue = se.Attribute(DataConstants.XMLSEARCH_VALUE_ATTR);

						if (m_KeyName == null) {m_KeyName = "";}
						if (m_KeyValue == null) {m_KeyValue = "";}

						if (AppConstants.SPEnableDebugging == true)
						{
							
							FileLogger.WriteLog("End of File...","End of File...End of File...\n" + m_KeyName + "-->" + m_KeyValue, LoggingConstants.ERROR_LOG);
							
						}

						// A missing key attribute becomes "". Two elements with the same key,
						// including two with no key, make Add throw. That exception is logged and
						// the walk goes on with the next sibling.
						HashLoad.Add(m_KeyName, m_KeyValue);

						

					}
					else if( (m_bIsTag ==true)
						&& (se.TagName.ToLower() != ElemTagName.ToLower()) )
					{
						m_bStopSearch = true;
					}

				
					if (se.ChildElements.Count > 0) 
					{ 
						depth ++;   
			

						foreach(ChildElement childEle in se.ChildElements)
						{
							if (m_bStopSearch)
							{
								break;
							}
							XMLParserTagLoad(childEle, depth, ElemTagName, ref HashLoad); 					
						}

						depth -=1;   

					}
				}
			}
			catch (Exception e)
			{
				oLog.log(LogType.LOG_ERROR, e.Source, e.Message, ref e);

			}
		}
		
		
		
	}
}
