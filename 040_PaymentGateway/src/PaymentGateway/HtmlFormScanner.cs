/*
 * Scans HTML through the markup parser callbacks, collecting text content outside script elements
 * and the name and value of each input element. Text is appended with a trailing space while
 * capture is on, and each named input adds one entry to both lists, so index i in names matches
 * index i in values. ResetParser empties all of this and restarts the base parser.
 */
using System;

   namespace PaymentGateway
   {

		internal sealed class HtmlFormScanner : MarkupParser
		{
			// fields related to the properties
			private bool capturingText;
			
			private TextBuffer textBuffer = new TextBuffer();
			private ValueList names = new ValueList();
			private ValueList values = new ValueList();
			
			internal HtmlFormScanner(Object obj) : base(null, obj)
			{
				// Text capture starts on here, and ResetParser turns it back on.
				capturingText = true;
			}
			
			public override void ResetParser()
			{
				names.Clear();
				values.Clear();
				textBuffer.Clear();
				
				capturingText = true;
				
				
				try
				{
					// A coded failure from restarting the base parser is swallowed, so ResetParser
					// does not throw one.
					base.Restart();
				}
				catch (CodedException)
				{
					
				}
				
			}
			
			internal string GetName(int index)
			{
				return names.GetItemText(index);
			}
			
			internal string GetValue(int index)
			{
				return values.GetItemText(index);
			}
			
			internal int IgnoresBadAttributePrefixes()
			{
				return names.GetCount();
			}
			
			internal string GetOutput()
			{
				return textBuffer.GetText();
			}
			
			
			public override void OnText(string buffer)
			{
				if (capturingText)
				{
					textBuffer.Append(buffer);
					textBuffer.Append(" ");
				}
			}
			
			public override void OnStartElement(string tag, string attr,string val, bool empty)
			{
				if (BufferUtil.EqualsIgnoreCase(attr, "script") == true)
				{
					capturingText = false;
					return ;
				}
				if(BufferUtil.EqualsIgnoreCase(attr, "input") == true)
				{
					// Only all-lower-case or all-upper-case attribute names are matched; an input
					// whose attribute is written "Name" in mixed case is skipped.
					int nameIdx = GetNodes().IndexOf((Object) "name");
					int valueIdx = GetNodes().IndexOf((Object) "value");
					if(nameIdx == - 1)
						nameIdx = GetNodes().IndexOf((Object) "NAME");
					if(valueIdx == - 1)
						valueIdx = GetNodes().IndexOf((Object) "VALUE");
					
					if(nameIdx != - 1)
					{
						names.AddString(((XmlAttribute) GetNodes().ItemAt(nameIdx)).Value());
						
						// An input without a value still adds an empty string, which keeps the two
						// lists the same length.
						if(valueIdx == - 1)
							values.AddString("");
						else
							values.AddString(((XmlAttribute) GetNodes().ItemAt(valueIdx)).Value());
					}
				}
			}
			public override void OnEndElement(string tag, string attr,string val, bool empty)
			{
				if (BufferUtil.EqualsIgnoreCase(attr, "script") == true)
					capturingText = true;
			}
		}
   }
