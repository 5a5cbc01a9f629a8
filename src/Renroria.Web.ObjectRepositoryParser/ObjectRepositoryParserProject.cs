/*
 * Scans a folder tree of C# source files line by line with regular expressions and builds an
 * XML-serializable model of their classes, methods, return types and parameters.
 * LoadObjectRepository drives the scan: each folder's files become containers through
 * createContainer, which uses the Find and Get helpers and CreateMethod. The containers are sorted
 * into four lists by the base class their file declares. The Extensions folder is read last so
 * that its methods can be merged into containers already found, and the finished model is saved to
 * and loaded from XML with SaveXmlFile and LoadXmlFile.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using System.Linq;

namespace Renroria.Web.ObjectRepositoryParser {

	[Serializable()]
	[XmlRoot(ElementName = "project")]
	public class ObjectRepositoryParserProject {

		#region Regex Strings

		/// <summary>
		/// Every pattern here is used with IgnorePatternWhitespace, so spaces outside character
		/// classes are dropped. A line matches only with public, later class, then a name followed
		/// by whitespace and a colon, so a class without a base list is never found.
		/// </summary>
		const string CLASS_NAME_REGEX_STRING = @"(?<=public [\w\s]* class \s+)(\w+)(?=\s+:)";
		/// <summary>
		/// Takes the first word after a colon and whitespace: for "public class Foo : BasePage,
		/// IDisposable" it yields BasePage, because \w+ stops at the comma.
		/// </summary>
		const string BASE_CLASS_NAME_REGEX_STRING = @"(?<=:\s+)(\w+)";
		/// <summary>
		/// The line must start with whitespace and then "public". The name is the word right after
		/// the modifiers and the return type, directly before an opening parenthesis, so a call
		/// inside a property body is not taken for a method.
		/// </summary>
		const string METHOD_NAME_REGEX_STRING = @"(?<=^ \s+ public \s+ ([\w<>\[\],?.]+ \s+)* )(\w+)(?=\s*\(.*\))";
		/// <summary>
		/// The first non-space token that follows a word and a space and comes right before a name
		/// and "(". For "    public static string GetName(int a)" it gives "string". A constructor
		/// such as "public Foo(int a)" has no such token, so the result is empty.
		/// </summary>
		const string RETURN_VALUE_REGEX_STRING = @"(?<=\w+\s)(\S+)(?=\s+ \w+ \()";
		/// <summary>
		/// Each match is one parameter starting after "(" or a comma and ending before a comma or
		/// ")", with an optional "= value" default. For "(int a, string b = null)" it gives "int a"
		/// and "string b = null"; "()" gives no matches.
		/// </summary>
		const string PARAMETER_LIST_REGEX_STRING = @"(?<=\, \s* | \()(\S+? \s+ \w+? (\s=\s-?\w+)?)(?=\s* \, | \s* \))";

		#endregion

		#region Class Types

		/// <summary>
		/// Compared by exact string equality with the text FindBaseClassName extracts.
		/// </summary>
		const string CLASS_TYPE_PAGE =		"BasePage";
		const string CLASS_TYPE_MENU =		"BaseMenu";
		const string CLASS_TYPE_COMPONENT =	"BaseComponent";
		const string CLASS_TYPE_NATIVE =	"PageObject";

		#endregion

		#region Members

		string _projectName;
		/// <summary>
		/// Container names are file names without extension, not the parsed class names, and all
		/// lookups and merges match on them.
		/// </summary>
		List<ObjectRepositoryParserContainer> _listOfNatives = new List<ObjectRepositoryParserContainer>();
		List<ObjectRepositoryParserContainer> _listOfMenus = new List<ObjectRepositoryParserContainer>();
		List<ObjectRepositoryParserContainer> _listOfComponents = new List<ObjectRepositoryParserContainer>();
		List<ObjectRepositoryParserContainer> _listOfPages = new List<ObjectRepositoryParserContainer>();

		#endregion

		#region Properties

		[XmlAttribute("projectName")]
		public string ProjectName { get { return _projectName; } set { _projectName = value; } }

		[XmlArrayItem(ElementName = "Native")]
		[XmlArray("Natives")]
		public List<ObjectRepositoryParserContainer> listOfNatives { get { return _listOfNatives; } private set { _listOfNatives = value; } }

		[XmlArrayItem(ElementName = "Menu")]
		[XmlArray("Menus")]
		public List<ObjectRepositoryParserContainer> listOfMenus { get { return _listOfMenus; } private set { _listOfMenus = value; } }

		[XmlArrayItem(ElementName = "Component")]
		[XmlArray("Components")]
		public List<ObjectRepositoryParserContainer> listOfComponents { get { return _listOfComponents; } private set { _listOfComponents = value; } }

		[XmlArrayItem(ElementName = "Page")]
		[XmlArray("Pages")]
		public List<ObjectRepositoryParserContainer> listOfPages { get { return _listOfPages; } private set { _listOfPages = value; } }

		#endregion

		#region Methods

		/// <summary>
		/// The order matters: the four folders fill the lists before Extensions runs, because
		/// Extensions only merges into containers that already exist. The first exception ends the
		/// scan, and anything loaded before it stays in the lists.
		/// </summary>
		public void LoadObjectRepository(string path) {
			try {
				LoadObjectRepositoryNatives(path);
				LoadObjectRepositoryMenus(path + @"\Menus\");
				LoadObjectRepositoryComponents(path + @"\Components\");
				LoadObjectRepositoryPages(path + @"\Pages\");
				LoadObjectRepositoryExtensions(path + @"\Extensions\");
			} catch (Exception ex) {
				Console.ForegroundColor = ConsoleColor.Red;
				Console.WriteLine("An error has occurred during parsing...");
				Console.ForegroundColor = ConsoleColor.Magenta;
				Console.WriteLine(ex.Message);
				Console.Beep();
				Console.ForegroundColor = ConsoleColor.Gray;
				Console.WriteLine("");
			}
		}

		/// <summary>
		/// Reads only the top level of the root folder and keeps only classes whose base is
		/// PageObject. A missing folder is skipped silently.
		/// </summary>
		public void LoadObjectRepositoryNatives(string path) {
			if (!Directory.Exists(path)) return;
			foreach (var file in Directory.GetFiles(path, "*.cs", SearchOption.TopDirectoryOnly)) {
				var newContainer = createContainer(file);
				if (newContainer.BaseClass == CLASS_TYPE_NATIVE) {
					listOfNatives.Add(newContainer);
				}
			}
		}

		/// <summary>
		/// Every file is added whatever its base class, including files with no base class, whose
		/// BaseClass is null.
		/// </summary>
		public void LoadObjectRepositoryMenus(string path) {
			if (!Directory.Exists(path)) return;
			foreach (var file in Directory.GetFiles(path, "*.cs", SearchOption.TopDirectoryOnly)) {
				listOfMenus.Add(createContainer(file));
			}
		}

		public void LoadObjectRepositoryComponents(string path) {
			if (!Directory.Exists(path)) return;
			foreach (var file in Directory.GetFiles(path, "*.cs", SearchOption.TopDirectoryOnly)) {
				listOfComponents.Add(createContainer(file));
			}
		}

		/// <summary>
		/// BasePage classes go to pages and PageObject classes go to natives. Files with any other
		/// base class are dropped.
		/// </summary>
		public void LoadObjectRepositoryPages(string path) {
			if (!Directory.Exists(path)) return;
			foreach (var file in Directory.GetFiles(path, "*.cs", SearchOption.TopDirectoryOnly)) {
				var newContainer = createContainer(file);
				if (newContainer.BaseClass == CLASS_TYPE_PAGE) {
					listOfPages.Add(newContainer);
				} else if (newContainer.BaseClass == CLASS_TYPE_NATIVE) {
					listOfNatives.Add(newContainer);
				}
			}
		}

		/// <summary>
		/// A file whose name matches an existing container is searched for in natives, pages, menus
		/// and components, in that order. Its methods are appended to the first hit with AddRange,
		/// without the per-method ContainsMethod check that createContainer uses.
		/// </summary>
		public void LoadObjectRepositoryExtensions(string path) {
			if (!Directory.Exists(path)) return;
			foreach (var file in Directory.GetFiles(path, "*.cs", SearchOption.TopDirectoryOnly)) {
				var container = createContainer(file);
				if (listOfNatives.Any(n => n.Name == container.Name)) {
					listOfNatives.First(n => n.Name == container.Name).listOfMethods.AddRange(container.listOfMethods);
				} else if (listOfPages.Any(p => p.Name == container.Name)) {
					listOfPages.First(p => p.Name == container.Name).listOfMethods.AddRange(container.listOfMethods);
				} else if (listOfMenus.Any(m => m.Name == container.Name)) {
					listOfMenus.First(m => m.Name == container.Name).listOfMethods.AddRange(container.listOfMethods);
				} else if (listOfComponents.Any(c => c.Name == container.Name)) {
					listOfComponents.First(c => c.Name == container.Name).listOfMethods.AddRange(container.listOfMethods);
				} else {
					// With no name match, the file becomes a new container sorted by its base
					// class. A file with no known base class is dropped.
					if (container.BaseClass == CLASS_TYPE_NATIVE)			this.listOfNatives.Add(container);
					else if (container.BaseClass == CLASS_TYPE_MENU)		this.listOfMenus.Add(container);
					else if (container.BaseClass == CLASS_TYPE_COMPONENT)	this.listOfComponents.Add(container);
					else if (container.BaseClass == CLASS_TYPE_PAGE)		this.listOfPages.Add(container);
				}
			}
		}

		/// <summary>
		/// Reads the whole file into lines, takes the base class from the first matching class
		/// line, and turns every matching method line into a method. Methods that ContainsMethod
		/// reports as present are skipped.
		/// </summary>
		ObjectRepositoryParserContainer createContainer(string filepath) {
			var name = Path.GetFileNameWithoutExtension(filepath);
			var container = new ObjectRepositoryParserContainer{ Name = name };
			var listOfLines = new List<string>();
			using (var reader = new StreamReader(new FileStream(filepath, FileMode.Open, FileAccess.Read))) while (!reader.EndOfStream) listOfLines.Add(reader.ReadLine());
			container.BaseClass = FindBaseClassName(listOfLines);
			foreach (var method in FindMethods(listOfLines)) {
				ObjectRepositoryParserMethod newMethod = this.CreateMethod(method);
				if (!container.ContainsMethod(newMethod)) {
					container.AddMethod(newMethod);
				}
			}
			return container;
		}

		/// <summary>
		/// Constructor is set exactly when the return-type match is empty, because Regex.Match
		/// returns an empty Value on failure.
		/// </summary>
		internal ObjectRepositoryParserMethod CreateMethod(string method) {
			var methodName = this.GetMethodName(method);
			var returnValue = this.GetMethodReturnValue(method);
			var newMethod = new ObjectRepositoryParserMethod {
				Name = methodName,
				ReturnValue = returnValue,
				Constructor = string.IsNullOrEmpty(returnValue),
			};
			foreach (var param in GetMethodParameterList(method)) {
				newMethod.AddParameter(param);
			}
			return newMethod;
		}

		internal string FindBaseClassName(List<string> listOfLines) {
			// Only the first line that the class pattern matches counts, so in a file with several
			// classes only the first with a base list decides the container's BaseClass.
			var firstClassLine = listOfLines.FirstOrDefault(l => Regex.IsMatch(l, CLASS_NAME_REGEX_STRING, RegexOptions.IgnorePatternWhitespace));
			if (!string.IsNullOrEmpty(firstClassLine)) {
				return Regex.Match(firstClassLine, BASE_CLASS_NAME_REGEX_STRING, RegexOptions.IgnorePatternWhitespace).Value;
			} else return null;
		}

		internal List<string> FindMethods(List<string> listOfLines) {
			// Each method must fit on one line, and a signature split across lines only matches if
			// its first line already holds the name, "(" and ")".
			return listOfLines.Where(l => Regex.IsMatch(l, METHOD_NAME_REGEX_STRING, RegexOptions.IgnorePatternWhitespace)).ToList();
		}

		internal string GetMethodName(string line) {
			return Regex.Match(line, METHOD_NAME_REGEX_STRING, RegexOptions.IgnorePatternWhitespace).Value;
		}

		internal string GetMethodReturnValue(string line) {
			return Regex.Match(line, RETURN_VALUE_REGEX_STRING, RegexOptions.IgnorePatternWhitespace).Value;
		}

		internal List<string> GetMethodParameterList(string line) {
			List<string> ret = new List<string>();
			var match = Regex.Match(line, PARAMETER_LIST_REGEX_STRING, RegexOptions.IgnorePatternWhitespace);
			// NextMatch continues after the previous match, so parameters come out in declaration
			// order.
			while (match.Success) {
				ret.Add(match.Value.Trim());
				match = match.NextMatch();
			}
			return ret;
		}

		/// <summary>
		/// These lookups return the first container with the given name. The Get methods return
		/// null when none matches.
		/// </summary>
		public bool ContainsNative(string name)		=> listOfNatives.Any(n => n.Name == name);
		public ObjectRepositoryParserContainer GetNative(string name)	=> listOfNatives.FirstOrDefault(n => n.Name == name);

		public bool ContainsMenu(string name)		=> listOfMenus.Any(m => m.Name == name);
		public ObjectRepositoryParserContainer GetMenu(string name)	=> listOfMenus.FirstOrDefault(m => m.Name == name);

		public bool ContainsComponent(string name)	=> listOfComponents.Any(c => c.Name == name);
		public ObjectRepositoryParserContainer GetComponent(string name) => listOfComponents.FirstOrDefault(c => c.Name == name);

		public bool ContainsPage(string name)		=> listOfPages.Any(p => p.Name == name);
		public ObjectRepositoryParserContainer GetPage(string name)	=> listOfPages.FirstOrDefault(p => p.Name == name);

		public void SaveXmlFile(string fileName) {
			if (string.IsNullOrEmpty(fileName)) {
				throw new ArgumentNullException("Filename must have a value...");
			}
			// A bare file name has an empty directory part, which Directory.Exists reports as
			// missing, so the path must include an existing folder.
			if (!Directory.Exists(Path.GetDirectoryName(fileName))) {
				throw new DirectoryNotFoundException("Directory '" + Path.GetDirectoryName(fileName) + "' must exist...");
			}
			// The whole object is serialized: the project name as an attribute and each list as an
			// element named by its XmlArray and XmlArrayItem attributes.
			var s = new XmlSerializer(typeof(ObjectRepositoryParserProject));
			TextWriter w = new StreamWriter(fileName);
			s.Serialize(w, this);
			w.Close();
		}

		public static ObjectRepositoryParserProject LoadXmlFile(string filename) {
			if (string.IsNullOrEmpty(filename)) {
				throw new ArgumentNullException("Filename must have a value...");
			}
			if (!File.Exists(filename)) {
				throw new FileNotFoundException("File must exist...");
			}
			// FileShare.Read lets other readers keep the file open while it is deserialized, and
			// the stream is disposed when the method returns.
			using (var fs = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read)) {
				var s = new XmlSerializer(typeof(ObjectRepositoryParserProject));
				return (ObjectRepositoryParserProject)s.Deserialize(fs);
			}
		}

		#endregion
	}

}
