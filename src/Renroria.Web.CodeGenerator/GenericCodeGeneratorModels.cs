/*
 * Builds C# source text, one string per line, for the model class of a repository page: a using
 * block, a namespace and a class deriving from BaseModel, with one property per fill-form or label
 * control. GenerateModelClass drives the process and calls the other two helpers in turn. When no
 * control qualifies, it returns an empty list rather than an empty class.
 */
using System;
using System.Collections.Generic;
using Renroria.Web.Generator.Utilities;
using Renroria.Web.ObjectRepository;

namespace Renroria.Web.CodeGenerator
{
    class GenericCodeGeneratorModels
    {
        internal static List<string> GenerateModelClass(
        CodeGeneratorConfiguration configuration,
        ObjectRepositoryPage definition)
        {
            // Only a null page is checked here; a null configuration would fail later when its
            // namespace is read.
            if (definition == null)
            {
                throw new ArgumentException(String.Format("definition must have a value..."));
            }

            List<String> modelClassCodeSnippet = new List<string>();
             modelClassCodeSnippet.AddRange(
                 GenerateModelUsings(configuration)
            );

            modelClassCodeSnippet.Add(String.Format(@"namespace {0}", configuration.NameSpaceRepository));
            modelClassCodeSnippet.Add(String.Format(@"{{"));
            // For a page named Login, this line reads "public class LoginModel : BaseModel".
            modelClassCodeSnippet.Add(String.Format(@"public class {0} : {1}", definition.Name + "Model", "BaseModel"));
            modelClassCodeSnippet.Add(String.Format(@"{{"));

            bool anyValues = false;
            foreach (ObjectRepositoryControl control in definition.ListOfControls)
            {
                if (GeneratorUtilities.IsFillFormObject(control.Type) ||
                    GeneratorUtilities.IsLabelObject(control.Type)
                )
                {
                    anyValues = true;
                    modelClassCodeSnippet.AddRange(
                        GenerateModelProperty(
                            control
                        )
                    );
                }
            }

            modelClassCodeSnippet.Add(String.Format(@"}}"));
            modelClassCodeSnippet.Add(String.Format(@"}}"));

            // The closing braces are added before this check, so Clear discards the whole snippet,
            // usings included.
            if (!anyValues)
            {
                modelClassCodeSnippet.Clear();
            }

            return modelClassCodeSnippet;
        }

        internal static List<string> GenerateModelUsings(
            CodeGeneratorConfiguration configuration
        )
        {
            List<String> usings = new List<string>();

            usings.Add(String.Format(@"using System;"));
            // The empty string becomes a blank line between the usings and the namespace.
            usings.Add(String.Format(@""));

            return usings;
        }

        internal static List<string> GenerateModelProperty(ObjectRepositoryControl control)
        {
            List<String> propertyCodeSnippet = new List<string>();
            // Boolean controls become nullable bool, and every other control becomes a string
            // property named exactly as the control.
            string dataType = "string";

            if (GeneratorUtilities.IsBooleanObject(control.Type))
            {
                dataType = "bool?";
            }

            propertyCodeSnippet.Add(
                String.Format(@"public {0} {1} {{ get; set; }}",
                    dataType,
                    control.Name
                )
            );

            return propertyCodeSnippet;
        }
    }
}
