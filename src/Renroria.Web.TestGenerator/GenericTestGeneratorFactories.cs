/*
 * Emits source lines for test-data factories. For a repository page it writes a partial
 * {Name}Factory class, whose static Default() fills a {Name}Model with recorded or random values,
 * or whose Empty() sets every covered property to null. Separately, it writes a user-model factory
 * that holds the configured credentials. GenerateTestFactoryClass walks the page's controls and
 * asks GenerateTestFactoryClassProperty for one assignment line per control, dropping any that
 * come back null. Random values come from GenericRandomizer, so two runs can emit different data.
 */
using System;
using System.Collections.Generic;
using Renroria.Web.Generator.Utilities;
using Renroria.Web.ObjectRepository;
using Renroria.Web.Randomizer;

namespace Renroria.Web.TestGenerator
{
	internal class GenericTestGeneratorFactories
	{
		internal static List<string> GenerateTestFactoryClass(GenericObjectRepository objectRepository, TestGeneratorConfiguration configuration, ObjectRepositoryPage definition, bool includeData)
		{
			List<string> lines = new List<string>();
			lines.Add(string.Format("using System;"));
			lines.Add(string.Format(""));
			lines.Add(string.Format("namespace {0}", configuration.NameSpaceTests));
			lines.Add(string.Format("{{"));
			lines.Add(string.Format("public partial class {0}", definition.Name + "Factory"));
			lines.Add(string.Format("{{"));
			// includeData picks the method name here and, further down, whether values are filled
			// or set to null; because the class is partial, a Default() output and an Empty()
			// output for the same page can compile side by side.
			if (includeData)
			{
				lines.Add(string.Format("public static {0} Default()", definition.Name + "Model"));
			}
			else
			{
				lines.Add(string.Format("public static {0} Empty()", definition.Name + "Model"));
			}
			lines.Add(string.Format("{{"));
			lines.Add(string.Format("{0} data = new {0}();", definition.Name + "Model"));
			lines.Add(string.Format(""));

			bool hasProperties = false;
			foreach (ObjectRepositoryControl control in definition.ListOfControls)
			{
				// Only fill-form and label controls become model properties; hasProperties is set
				// even when the property line comes back null, so one such control is enough to
				// keep the output.
				if (GeneratorUtilities.IsFillFormObject(control.Type) || GeneratorUtilities.IsLabelObject(control.Type))
				{
					hasProperties = true;
					string property = GenerateTestFactoryClassProperty(control, includeData);
					if (property != null)
					{
						lines.Add(property);
					}
				}
			}

			lines.Add(string.Format(""));
			lines.Add(string.Format("return data;"));
			lines.Add(string.Format("}}"));
			lines.Add(string.Format("}}"));
			lines.Add(string.Format("}}"));

			// A page with no fill-form or label controls yields an empty list instead of a factory
			// whose method only creates and returns the model.
			if (!hasProperties)
			{
				lines.Clear();
			}
			return lines;
		}

		internal static string GenerateTestFactoryClassProperty(ObjectRepositoryControl control, bool includeData)
		{
			if (control == null)
			{
				throw new ArgumentException(string.Format("WebObjectRepositoryControl must have a value..."));
			}

			if (includeData)
			{
				// A recorded default wins over random data and is escaped for the emitted string
				// literal.
				if (!string.IsNullOrEmpty(control.Default))
				{
					return string.Format("data.{0} = \"{1}\";", control.Name, GeneratorUtilities.GetCSharpString(control.Default));
				}

				// Length for random text is 6 when Maxlength is absent, otherwise its value capped
				// at 10: "25" gives 10 and "4" gives 4. int.Parse throws FormatException if
				// Maxlength is not an integer.
				int length = 6;
				if (!string.IsNullOrEmpty(control.Maxlength))
				{
					length = int.Parse(control.Maxlength);
					if (length > 10)
					{
						length = 10;
					}
				}

				// Types are matched by prefix in this order, and the first match decides the
				// value; combo and list boxes pick from the control's Options, and the text box is
				// the only branch that uses the length above.
				if (control.Type.StartsWith(GeneratorUtilities.sWebTextBox))
				{
					return string.Format("data.{0} = \"{1}\";", control.Name, GenericRandomizer.GenerateRandomString(length));
				}
				if (control.Type.StartsWith(GeneratorUtilities.sWebComboBox))
				{
					return string.Format("data.{0} = \"{1}\";", control.Name, GenericRandomizer.GenerateRandomStringByOptions(control.Options));
				}
				if (control.Type.StartsWith(GeneratorUtilities.sWebListBox))
				{
					return string.Format("data.{0} = \"{1}\";", control.Name, GenericRandomizer.GenerateRandomStringByOptions(control.Options));
				}
				if (control.Type.StartsWith(GeneratorUtilities.sWebCheckBox))
				{
					// bool.ToString gives "True" or "False", which is lowered here to the C#
					// literals true and false and emitted without quotes.
					return string.Format("data.{0} = {1};", control.Name, GenericRandomizer.GenerateRandomBoolean().ToString().ToLower());
				}
				if (control.Type.StartsWith(GeneratorUtilities.sWebRadioButton))
				{
					return string.Format("data.{0} = {1};", control.Name, GenericRandomizer.GenerateRandomBoolean().ToString().ToLower());
				}
				if (control.Type.StartsWith(GeneratorUtilities.sWebFileBox))
				{
					return string.Format("data.{0} = \"{1}\";", control.Name, GenericRandomizer.GenerateRandomFilePath(8));
				}
				if (control.Type.StartsWith(GeneratorUtilities.sWebSpinBox))
				{
					return string.Format("data.{0} = \"{1}\";", control.Name, GenericRandomizer.GenerateRandomStringOfDigits(1));
				}
				if (control.Type.StartsWith(GeneratorUtilities.sWebNumberBox))
				{
					return string.Format("data.{0} = \"{1}\";", control.Name, GenericRandomizer.GenerateRandomStringOfDigits(3));
				}
				if (control.Type.StartsWith(GeneratorUtilities.sWebDateBox))
				{
					return string.Format("data.{0} = \"{1}\";", control.Name, GenericRandomizer.GenerateRandomDate());
				}
				if (control.Type.StartsWith(GeneratorUtilities.sWebTimeBox))
				{
					return string.Format("data.{0} = \"{1}\";", control.Name, GenericRandomizer.GenerateRandomTime());
				}
				if (control.Type.StartsWith(GeneratorUtilities.sWebEmailBox))
				{
					return string.Format("data.{0} = \"{1}\";", control.Name, GenericRandomizer.GenerateRandomEmail(5));
				}
				if (control.Type.StartsWith(GeneratorUtilities.sWebUrlBox))
				{
					return string.Format("data.{0} = \"{1}\";", control.Name, GenericRandomizer.GenerateRandomUrl(5).ToLower());
				}
				if (control.Type.StartsWith(GeneratorUtilities.sWebRangeSlider))
				{
					return string.Format("data.{0} = \"{1}\";", control.Name, GenericRandomizer.GenerateRandomStringOfDigits(1));
				}
			}
			else
			{
				return string.Format("data.{0} = {1};", control.Name, "null");
			}
			// With includeData set, a control whose type matches none of the prefixes returns
			// null, and the caller then emits no line for it.
			return null;
		}

		internal static List<string> GenerateTestUserModelFactory(TestGeneratorConfiguration configuration)
		{
			List<string> lines = new List<string>();
			lines.Add(string.Format("using System;"));
			lines.Add(string.Format(""));
			lines.Add(string.Format("namespace {0}", configuration.NameSpaceTests));
			lines.Add(string.Format("{{"));
			// Without a sub-project the class is partial and named {Project}UserModelFactory; with
			// one, for example project Shop and sub-project Admin, it is the non-partial
			// ShopAdminUserModelFactory, whose Default() returns a ShopAdminUserModel.
			if (configuration.SubProjectName == null)
			{
				lines.Add(string.Format("public partial class {0}UserModelFactory", configuration.ProjectName));
			}
			else
			{
				lines.Add(string.Format("public class {0}{1}UserModelFactory", configuration.ProjectName, configuration.SubProjectName));
			}
			lines.Add(string.Format("{{"));
			if (configuration.SubProjectName == null)
			{
				lines.Add(string.Format("public static {0}UserModel Default()", configuration.ProjectName));
			}
			else
			{
				lines.Add(string.Format("public static {0}{1}UserModel Default()", configuration.ProjectName, configuration.SubProjectName));
			}
			lines.Add(string.Format("{{"));
			if (configuration.SubProjectName == null)
			{
				lines.Add(string.Format("{0}UserModel data = new {0}UserModel();", configuration.ProjectName));
			}
			else
			{
				lines.Add(string.Format("{0}{1}UserModel data = new {0}{1}UserModel();", configuration.ProjectName, configuration.SubProjectName));
			}
			// UserId and Password are escaped for the string literals of the generated source.
			lines.Add(string.Format("data.UserId = \"{0}\";", GeneratorUtilities.GetCSharpString(configuration.UserId)));
			lines.Add(string.Format("data.Password = \"{0}\";", GeneratorUtilities.GetCSharpString(configuration.Password)));
			lines.Add(string.Format(""));
			lines.Add(string.Format("return data;"));
			lines.Add(string.Format("}}"));
			lines.Add(string.Format("}}"));
			lines.Add(string.Format("}}"));
			return lines;
		}
	}
}
