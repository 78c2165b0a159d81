/*
 * Builds a proxy library on first use by filling placeholders in a template file and compiling it
 * with the C# code provider, then loads it and binds its methods. All state is static and shared
 * by every instance. The static constructor runs first; it compiles only when the library is
 * missing or older than the template, then looks up the proxy type and methods by reflection. The
 * public instance methods forward to the proxy object with no arguments and discard any result.
 */
using System;
using System.CodeDom.Compiler;
using System.IO;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using Microsoft.CSharp;

namespace Subassembly
{
    internal class SuperficieCategoriasSondagens
    {
        /// <summary>
        /// Instance of the loaded proxy type that every wrapper call is invoked on; it stays null
        /// if loading fails before it is created.
        /// </summary>
        private static object _subassemblyProxy;
        private static MethodInfo _DrawMethod;
        private static MethodInfo _GetLogicalNamesMethod;
        private static MethodInfo _GetInputParametersMethod;
        private static MethodInfo _GetOutputParametersMethod;

        /// <summary>
        /// Builds the proxy library from the template when needed and loads its methods.
        /// </summary>
        static SuperficieCategoriasSondagens()
        {
            _subassemblyProxy = null;
            _DrawMethod = null;
            _GetLogicalNamesMethod = null;
            _GetInputParametersMethod = null;
            _GetOutputParametersMethod = null;

            // The library sits beside this assembly, while the template sits beside the host
            // executable, so the two paths can differ.
            string assemblyDirectory = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            string proxyDllPath = Path.Combine(assemblyDirectory, "799e087b8c6d4a20b6e15f0554438177_Proxy.dll");
            string applicationDirectory = Path.GetDirectoryName(Application.ExecutablePath);
            string templatePath = Path.Combine(applicationDirectory, "ProxyDllTemplate.tpl");
            bool needsCompile = false;

            // With no library the template is always read, so a missing template makes ReadAllText
            // throw, which surfaces as a type-initialization failure.
            if (!File.Exists(proxyDllPath))
            {
                needsCompile = true;
            }
            else
            {
                DateTime proxyWriteTime = File.GetLastWriteTime(proxyDllPath);
                DateTime templateWriteTime = File.GetLastWriteTime(templatePath);
                // The library is rebuilt only when the template is there and strictly newer; equal
                // timestamps or no template keep the existing library.
                if (File.Exists(templatePath) && proxyWriteTime < templateWriteTime)
                {
                    needsCompile = true;
                }
            }

            if (needsCompile)
            {
                string template = File.ReadAllText(templatePath);
                // Fills the template's three placeholders with this class's name, the data file
                // name and a version string before compiling.
                string sourceCode = template.Replace("%SubassemblyClassName_Proxy%", "SuperficieCategoriasSondagens");
                sourceCode = sourceCode.Replace("%XamlFileName_Proxy%", "799e087b8c6d4a20b6e15f0554438177");
                sourceCode = sourceCode.Replace("%Version_Proxy%", "10.4.524.0");
                string[] references = new string[]
                {
                    "System.Windows.Forms.dll",
                    "Microsoft.CSharp.dll",
                    "System.dll"
                };
                // Removes the stale library before compiling so no old output stays at that path;
                // compile errors throw out of the static constructor.
                if (File.Exists(proxyDllPath))
                {
                    File.Delete(proxyDllPath);
                }
                CompileCodes(sourceCode, references, proxyDllPath);
            }

            // Runs whether or not a compile happened.
            InitializeMethods(proxyDllPath);
        }

        /// <summary>
        /// Loads the proxy library and looks up the methods it provides.
        /// </summary>
        private static void InitializeMethods(string dllFile)
        {
            // Any exception here is caught, so method fields bound before the failure keep their
            // values and the rest stay null.
            try
            {
                Assembly proxyAssembly = Assembly.LoadFrom(dllFile);
                // Passing true makes a missing type throw rather than return null.
                Type proxyType = proxyAssembly.GetType("Autodesk.SubassemblyComposer.CivilRuntime.SuperficieCategoriasSondagens", true);
                // Each lookup is by name only; a missing method gives null and an overloaded name
                // throws.
                _DrawMethod = proxyType.GetMethod("Draw");
                _GetLogicalNamesMethod = proxyType.GetMethod("GetLogicalNames");
                _GetInputParametersMethod = proxyType.GetMethod("GetInputParameters");
                _GetOutputParametersMethod = proxyType.GetMethod("GetOutputParameters");
                _subassemblyProxy = Activator.CreateInstance(proxyType);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Compiles the given source code into a library at the given path.
        /// </summary>
        private static void CompileCodes(string sourceCodes, string[] assembliesReferenced, string outputDLLPath)
        {
            // The third argument asks for debug information; with GenerateExecutable false the
            // output is a library written to the given path.
            CompilerParameters parameters = new CompilerParameters(assembliesReferenced, outputDLLPath, true);
            parameters.GenerateExecutable = false;
            using (CSharpCodeProvider provider = new CSharpCodeProvider())
            {
                CompilerResults results = provider.CompileAssemblyFromSource(parameters, new string[] { sourceCodes });
                if (results.Errors.HasErrors)
                {
                    StringBuilder errors = new StringBuilder();
                    foreach (CompilerError error in results.Errors)
                    {
                        errors.AppendLine(error.ToString());
                    }
                    // Every compiler error is on its own line, appended straight after the message
                    // with no separator.
                    throw new ApplicationException("Failed to compile assembly from source!" + errors.ToString());
                }
            }
        }

        /// <summary>
        /// Handles Draw flow for a Subassembly.
        /// </summary>
        public void Draw()
        {
            // Invokes with no arguments on the shared proxy; an exception from the proxy comes
            // back wrapped by reflection.
            _DrawMethod.Invoke(_subassemblyProxy, null);
        }

        /// <summary>
        /// Handles Get Logical Names flow for a Subassembly.
        /// </summary>
        public void GetLogicalNames()
        {
            _GetLogicalNamesMethod.Invoke(_subassemblyProxy, null);
        }

        /// <summary>
        /// Handles Get Output Parameters flow for a Subassembly.
        /// </summary>
        public void GetOutputParameters()
        {
            _GetOutputParametersMethod.Invoke(_subassemblyProxy, null);
        }

        /// <summary>
        /// Handles Get Input Parameters flow for a Subassembly.
        /// </summary>
        public void GetInputParameters()
        {
            _GetInputParametersMethod.Invoke(_subassemblyProxy, null);
        }

        /// <summary>
        /// Creating the first instance triggers the static constructor, so construction can run the
        /// compile.
        /// </summary>
        public SuperficieCategoriasSondagens() { }
    }
}
