/*
 * Colors C# source text in a RichTextBox by running a fixed sequence of regex passes over its
 * Text, each selecting matched ranges and setting SelectionColor. Later passes overwrite earlier
 * ones where ranges overlap, so strings and comments run last and replace keyword colors inside
 * them. Most passes build a keyword list and hand it to one of three helpers that differ only in
 * the boundary assertions placed around each keyword. The passes move the current selection and
 * leave it on the last match.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace FenleLia.Utilities
{
	public class RichTextBoxFormatter
	{
		// Format everything
		public static void FormatAsCSharpSourceCode(RichTextBox richTextBox)
		{
			// Set font properties
			richTextBox.Font = new Font(new FontFamily("Consolas"), 10);
			richTextBox.WordWrap = false;
			
			// Set background color
			richTextBox.BackColor = Color.White;

			// Set color variables
			Color blue = Color.Blue;
			Color purple = Color.FromArgb(143, 8, 196);
			Color teal = Color.FromArgb(43, 145, 175);
			Color yellow = Color.FromArgb(116, 83, 31);
			Color salmon = Color.FromArgb(160, 21, 21);
			Color green = Color.Green;
			Color gray = Color.Gray;

			// Format rich text box
			FormatDataTypes(richTextBox, blue);
			// The call order is the color precedence. For example, "int" inside a quoted string is
			// first colored by FormatDataTypes, then recolored by FormatQuotedStrings.
			FormatStatements(richTextBox, purple);
			FormatNunitAttributes(richTextBox, teal);
			FormatMethods(richTextBox, yellow);
			FormatClasses(richTextBox, teal);
			FormatQuotedStrings(richTextBox, salmon);
			FormatCommentTexts(richTextBox, green);
			FormatComments(richTextBox, gray);
		}

		// Format data types
		public static void FormatDataTypes(RichTextBox richTextBox, Color color)
		{
			// Each entry is matched between \b anchors, so "int" is not colored inside "print" or
			// "integer", and "in" is not colored inside "int".
			List<string> listOfKeyWords = new List<string>();
			listOfKeyWords.Add("bool");
			listOfKeyWords.Add("byte");
			listOfKeyWords.Add("sbyte");
			listOfKeyWords.Add("short");
			listOfKeyWords.Add("ushort");
			listOfKeyWords.Add("int");
			listOfKeyWords.Add("uint");
			listOfKeyWords.Add("long");
			listOfKeyWords.Add("ulong");
			listOfKeyWords.Add("double");
			listOfKeyWords.Add("float");
			listOfKeyWords.Add("decimal");
			listOfKeyWords.Add("string");
			listOfKeyWords.Add("char");
			listOfKeyWords.Add("void");
			listOfKeyWords.Add("object");
			listOfKeyWords.Add("typeof");
			listOfKeyWords.Add("sizeof");
			listOfKeyWords.Add("null");
			listOfKeyWords.Add("true");
			listOfKeyWords.Add("false");
			listOfKeyWords.Add("lock");
			listOfKeyWords.Add("public");
			listOfKeyWords.Add("private");
			listOfKeyWords.Add("internal");
			listOfKeyWords.Add("protected");
			listOfKeyWords.Add("static");
			listOfKeyWords.Add("readonly");
			listOfKeyWords.Add("sealed");
			listOfKeyWords.Add("const");
			listOfKeyWords.Add("fixed");
			listOfKeyWords.Add("stackalloc");
			listOfKeyWords.Add("volatile");
			listOfKeyWords.Add("new");
			listOfKeyWords.Add("override");
			listOfKeyWords.Add("abstract");
			listOfKeyWords.Add("virtual");
			listOfKeyWords.Add("event");
			listOfKeyWords.Add("extern");
			listOfKeyWords.Add("ref");
			listOfKeyWords.Add("out");
			listOfKeyWords.Add("in");
			listOfKeyWords.Add("is");
			listOfKeyWords.Add("as");
			listOfKeyWords.Add("params");
			listOfKeyWords.Add("__arglist");
			listOfKeyWords.Add("__makeref");
			listOfKeyWords.Add("__reftype");
			listOfKeyWords.Add("__refvalue");
			listOfKeyWords.Add("this");
			listOfKeyWords.Add("base");
			listOfKeyWords.Add("namespace");
			listOfKeyWords.Add("using");
			listOfKeyWords.Add("class");
			listOfKeyWords.Add("struct");
			listOfKeyWords.Add("interface");
			listOfKeyWords.Add("enum");
			listOfKeyWords.Add("delegate");
			listOfKeyWords.Add("checked");
			listOfKeyWords.Add("unchecked");
			listOfKeyWords.Add("unsafe");
			listOfKeyWords.Add("operator");
			listOfKeyWords.Add("implicit");
			listOfKeyWords.Add("explicit");
			listOfKeyWords.Add("partial");
			listOfKeyWords.Add("set");
			listOfKeyWords.Add("get");
			listOfKeyWords.Add("var");
			FormatRichTextColorByWordBoundary(richTextBox, listOfKeyWords, color);
		}
		
		// Format statements
		public static void FormatStatements(RichTextBox richTextBox, Color color)
		{
			List<string> listOfKeyWords = new List<string>();
			listOfKeyWords.Add("if");
			listOfKeyWords.Add("else");
			listOfKeyWords.Add("switch");
			listOfKeyWords.Add("case");
			listOfKeyWords.Add("do");
			listOfKeyWords.Add("break");
			listOfKeyWords.Add("while");
			listOfKeyWords.Add("for");
			listOfKeyWords.Add("foreach");
			listOfKeyWords.Add("continue");
			listOfKeyWords.Add("default");
			listOfKeyWords.Add("goto");
			listOfKeyWords.Add("return");
			listOfKeyWords.Add("yield");
			listOfKeyWords.Add("try");
			listOfKeyWords.Add("catch");
			listOfKeyWords.Add("throw");
			listOfKeyWords.Add("finally");
			FormatRichTextColorByWordBoundary(richTextBox, listOfKeyWords, color);
		}
		
		// Format Nunit specific attributes
		public static void FormatNunitAttributes(RichTextBox richTextBox, Color color)
		{
			List<string> listOfKeyWords = new List<string>();
			// Word boundaries keep "Test" from coloring part of "TestFixture" or "TestCase", so
			// short and long names can share the list in any order.
			listOfKeyWords.Add("TestFixture");
			listOfKeyWords.Add("OneTimeSetUp");
			listOfKeyWords.Add("SetUp");
			listOfKeyWords.Add("OneTimeTearDown");
			listOfKeyWords.Add("TearDown");
			listOfKeyWords.Add("Description");
			listOfKeyWords.Add("Category");
			listOfKeyWords.Add("TestCase");
			listOfKeyWords.Add("Test");
			listOfKeyWords.Add("Ignore");
			listOfKeyWords.Add("Assert");
			listOfKeyWords.Add("By");
			FormatRichTextColorByWordBoundary(richTextBox, listOfKeyWords, color);
		}
		
		// Format methods
		public static void FormatMethods(RichTextBox richTextBox, Color color)
		{
			// Matches a space, a capitalized identifier and "(". For " Foo(" at index 10 (length
			// 5), it selects four characters from 10, the space and "Foo", dropping the
			// parenthesis.
			foreach (Match match in Regex.Matches(richTextBox.Text, @" [A-Z]\w*\("))
			{
				richTextBox.Select(match.Index, (match.Length-1));
				richTextBox.SelectionColor = color;
			}
			
			// The dot form skips both the dot and the parenthesis: ".Bar(" at index 20 selects
			// three characters from 21, which is "Bar".
			foreach (Match match in Regex.Matches(richTextBox.Text, @"\.[A-Z]\w*\("))
			{
				richTextBox.Select((match.Index+1), (match.Length-2));
				richTextBox.SelectionColor = color;
			}			
		}
		
		// Format classes
		public static void FormatClasses(RichTextBox richTextBox, Color color)
		{
			// Collects type names from declaration-like contexts such as "class Foo", "new List"
			// and "class A : Base", then colors every whole-word occurrence of those names
			// anywhere in the text.
			List<string> listOfKeyWords = new List<string>();
			
			List<string> tokens = new List<string>();
			tokens.Add("class");
			tokens.Add("private");
			tokens.Add("protected");
			tokens.Add("public");
			tokens.Add("internal");
			tokens.Add("static");
			tokens.Add("new");
			tokens.Add(":");
			foreach (string token in tokens)
			{
				// The token is not anchored, so "renew Item" also yields "Item". Exactly one space
				// must follow the token, so "new  Foo" with two spaces is not collected.
				foreach (Match match in Regex.Matches(richTextBox.Text, token + @" [A-Z]\w*\b"))
				{
					// Only the leading token is cut off, so a name containing the token text stays
					// whole.
					string className = match.Value.Substring(token.Length).Trim();
					if (!listOfKeyWords.Contains(className))
					{
						listOfKeyWords.Add(className);
					}
				}
			}
			
			// Picks up names used for static access, for example "x = Console.Write" yields
			// "Console". \w cannot match "=" or ".", so the Replace calls only strip the two end
			// characters.
			foreach (Match match in Regex.Matches(richTextBox.Text, @"= [A-Z]\w*\."))
			{
				string className = ((match.Value.Replace("=", "")).Replace(".", "")).Trim();
				if (!listOfKeyWords.Contains(className))
				{
					listOfKeyWords.Add(className);
				}
			}
			
			FormatRichTextColorByWordBoundary(richTextBox, listOfKeyWords, color);
		}
		
		// Format quoted strings
		public static void FormatQuotedStrings(RichTextBox richTextBox, Color color)
		{
			// Each match runs from a quote to the next quote, backslashes included. [^"] also
			// crosses line breaks, so an unpaired quote colors text up to the next quote further
			// down.
			foreach (Match match in Regex.Matches(richTextBox.Text, "\"([^\"]*)\""))
			{
				richTextBox.Select(match.Index, match.Length);
				richTextBox.SelectionColor = color;
			}
		}
		
		// Format comment text
		public static void FormatCommentTexts(RichTextBox richTextBox, Color color)
		{
			// \B before the slashes requires a non-word character or the start of the text ahead
			// of them, so "x//" is skipped. The match then takes whitespace-separated words and
			// stops at the first other character, so "// non-word" ends before "-".
			foreach (Match match in Regex.Matches(richTextBox.Text, @"\B(//+)(\s\w+)+"))
			{
				// The +3 offset skips "// ". For "/// text" it skips the three slashes and colors
				// the following space as well.
				richTextBox.Select((match.Index+3), (match.Length-3));
				richTextBox.SelectionColor = color;
			}
		}
		
		// Format comments
		public static void FormatComments(RichTextBox richTextBox, Color color)
		{
			List<string> listOfKeyWords1 = new List<string>();
			// "//" between \B anchors needs non-word characters on both sides, so "// Set"
			// matches. It also matches the first two slashes of "///", which the next entry covers
			// again.
			listOfKeyWords1.Add("//");
			listOfKeyWords1.Add("///");
			listOfKeyWords1.Add("<summary>");
			listOfKeyWords1.Add("</summary>");
			FormatRichTextColorByNonWordBoundary(richTextBox, listOfKeyWords1, color);
			
			List<string> listOfKeyWords2 = new List<string>();
			listOfKeyWords2.Add("#region");
			listOfKeyWords2.Add("#endregion");
			FormatRichTextColorByWordMatch(richTextBox, listOfKeyWords2, color);
		}

		// Format rich text color by word boundary
		public static void FormatRichTextColorByWordBoundary(RichTextBox richTextBox, List<string> listOfKeyWords, Color color)
		{
			// Keywords are inserted into the pattern unescaped, so none may contain regex
			// metacharacters. keyWord.Length equals the match length because the pattern matches
			// the keyword literally.
			foreach (string keyWord in listOfKeyWords)
			{
				foreach (Match match in Regex.Matches(richTextBox.Text, @"\b" + keyWord + @"\b"))
				{
					richTextBox.Select(match.Index, keyWord.Length);
					richTextBox.SelectionColor = color;
				}
			}
		}
		
		// Apply format of rich text color by non-word boundary
		public static void FormatRichTextColorByNonWordBoundary(RichTextBox richTextBox, List<string> listOfKeyWords, Color color)
		{
			foreach (string keyWord in listOfKeyWords)
			{
				// \B on both ends fits keywords that begin and end with symbols, such as "//" and
				// "</summary>", which need non-word neighbours on each side.
				foreach (Match match in Regex.Matches(richTextBox.Text, @"\B" + keyWord + @"\B"))
				{
					richTextBox.Select(match.Index, keyWord.Length);
					richTextBox.SelectionColor = color;
				}
			}
		}
		
		// Format rich text color by word match
		public static void FormatRichTextColorByWordMatch(RichTextBox richTextBox, List<string> listOfKeyWords, Color color)
		{
			foreach (string keyWord in listOfKeyWords)
			{
				// With no anchors, "#region" and "#endregion" are colored wherever those
				// characters appear.
				foreach (Match match in Regex.Matches(richTextBox.Text, keyWord))
				{
					richTextBox.Select(match.Index, keyWord.Length);
					richTextBox.SelectionColor = color;
				}
			}
		}
	}
}
