/*
 * Stores one entry of the configuration's command list as four free-form strings: Name, Locator,
 * Type and Value. Each is kept exactly as assigned, with no parsing or checks, and stays null
 * until set.
 */
using System;
namespace Renroria.Web.CodeGenerator
{
	public class CodeGeneratorConfigurationCommand
	{
		
		private string _Name;
		private string _Locator;
		private string _Type;
		private string _Value;
		
		public string Name
		{
			get { return _Name; }
			set { _Name = value; }
		}
		
		public string Locator
		{
			get { return _Locator; }
			set { _Locator = value; }
		}
		
		public string Type
		{
			get { return _Type; }
			set { _Type = value; }
		}
		
		public string Value
		{
			get { return _Value; }
			set { _Value = value; }
		}
		
	}
}
