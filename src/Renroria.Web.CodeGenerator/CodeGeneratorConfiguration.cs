/*
 * Holds the settings for one code generation run as plain get/set properties over private fields,
 * with no validation or other logic: four strings, ten boolean switches and a list of command
 * entries. The booleans start false and the strings start null until a caller assigns them, and no
 * setter depends on another, so they can be assigned in any order.
 */
using System.Collections.Generic;

namespace Renroria.Web.CodeGenerator
{
	public class CodeGeneratorConfiguration
	{

		private string _projectName;
		private string _codeGeneratorPath;
		private string _repositoryName;
		private string _repositoryNameSpace;
		private bool _includeNatives;
		private bool _includeMenus;
		private bool _includeComponents;
		private bool _includePages;
		private bool _includeModels;
		private bool _includeControls;
		private bool _includeHeaderComment;
		private bool _includeFillForms;
		private bool _generateDirectories;
		private bool _overwriteExistingFiles;
		/// <summary>
		/// Initialized here so that a new instance returns an empty list rather than null, which
		/// lets callers add commands straight away without creating the list first.
		/// </summary>
		private List<CodeGeneratorConfigurationCommand> _listOfCommands = new List<CodeGeneratorConfigurationCommand>();

		public string ProjectName {
			get { return _projectName; }
			set { _projectName = value; }
		}

		public string CodeGeneratorPath {
			get { return _codeGeneratorPath; }
			set { _codeGeneratorPath = value; }
		}

		/// <summary>
		/// The public name differs from its backing field, so searching for "RepositoryName" finds
		/// the field and not this property.
		/// </summary>
		public string ObjectRepositoryName {
			get { return _repositoryName; }
			set { _repositoryName = value; }
		}

		/// <summary>
		/// This backs onto _repositoryNameSpace; the public name reverses the word order, so it
		/// does not match the field name.
		/// </summary>
		public string NameSpaceRepository {
			get { return _repositoryNameSpace; }
			set { _repositoryNameSpace = value; }
		}

		public bool IncludeNatives {
			get { return _includeNatives; }
			set { _includeNatives = value; }
		}

		public bool IncludeMenus {
			get { return _includeMenus; }
			set { _includeMenus = value; }
		}

		public bool IncludeComponents {
			get { return _includeComponents; }
			set { _includeComponents = value; }
		}

		public bool IncludePages {
			get { return _includePages; }
			set { _includePages = value; }
		}

		public bool IncludeModels {
			get { return _includeModels; }
			set { _includeModels = value; }
		}

		public bool IncludeControls {
			get { return _includeControls; }
			set { _includeControls = value; }
		}

		public bool IncludeHeaderComment {
			get { return _includeHeaderComment; }
			set { _includeHeaderComment = value; }
		}

		public bool IncludeFillForms {
			get {
				return _includeFillForms;
			}
			set {
				_includeFillForms = value;
			}
		}

		public bool GenerateDirectories {
			get { return _generateDirectories; }
			set { _generateDirectories = value; }
		}

		/// <summary>
		/// Like the other switches, it is only stored here and defaults to false when never set.
		/// </summary>
		public bool OverwriteExistingFiles {
			get { return _overwriteExistingFiles; }
			set { _overwriteExistingFiles = value; }
		}

		/// <summary>
		/// Starts empty; only code in this assembly can replace the list, though any caller can
		/// still add or remove commands on the returned instance.
		/// </summary>
		public List<CodeGeneratorConfigurationCommand> ListOfCommands {
			get { return _listOfCommands; }
			internal set { _listOfCommands = value; }
		}

	}
}
