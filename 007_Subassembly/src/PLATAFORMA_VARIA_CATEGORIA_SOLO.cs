/*
 * Builds a proxy assembly from a text template on first use of the class, loads it, and forwards
 * four public calls to the loaded instance through reflection. The static constructor decides
 * whether to regenerate the DLL next to the running assembly, fills placeholders in the template,
 * compiles it, then binds the method handles and creates the instance. The public methods rely on
 * the handles and the instance set up by that constructor, and every object of this class shares
 * them.
 */
using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

using Microsoft.CSharp;
using System.CodeDom.Compiler;

namespace Subassembly
{
    class PLATAFORMA_VARIA_CATEGORIA_SOLO
    {
        static object _subassemblyProxy = null;
        static MethodInfo _DrawMethod = null;
        static MethodInfo _GetLogicalNamesMethod = null;
        static MethodInfo _GetInputParametersMethod = null;
        static MethodInfo _GetOutputParametersMethod = null;
        static PLATAFORMA_VARIA_CATEGORIA_SOLO()
        {
            string assemblyPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            string proxyDllPath = Path.Combine(assemblyPath, @"bc10c0a721c94874bc3c4eecdbd0888e_Proxy.dll");

            string templateDirectory = Path.GetDirectoryName(Application.ExecutablePath);
            string templateFileName = Path.Combine(templateDirectory, @"ProxyDllTemplate.tpl");

            // The DLL is rebuilt when it is missing or older than the template; if it exists and
            // the template does not, the existing DLL is kept. Example: proxy written at 10:00 and
            // template saved at 10:05 gives proxyTime < templateTime, so it is rebuilt.
            bool recompile = false;
            if (!File.Exists(proxyDllPath))
                recompile = true;
            else if (File.Exists(templateFileName))
            {
                DateTime proxyTime = File.GetLastWriteTime(proxyDllPath);
                DateTime templateTime = File.GetLastWriteTime(templateFileName);
                if (proxyTime < templateTime)
                    recompile = true;
            }

            if (recompile)
            {
                string sourceCode = File.ReadAllText(templateFileName);

                // Placeholders are swapped by exact, case-sensitive text match.
                sourceCode = sourceCode.Replace("%SubassemblyClassName_Proxy%", "PLATAFORMA_VARIA_CATEGORIA_SOLO");

                sourceCode = sourceCode.Replace("%XamlFileName_Proxy%", "bc10c0a721c94874bc3c4eecdbd0888e");
                sourceCode = sourceCode.Replace("%Version_Proxy%", "12.0.842.0");

                string[] assemblies = { "System.Windows.Forms.dll", "Microsoft.CSharp.dll", "System.dll" };

                // The old DLL is removed before compiling into the same path.
                if (File.Exists(proxyDllPath)) File.Delete(proxyDllPath);
                CompileCodes(sourceCode, assemblies, proxyDllPath);
            }

            InitializeMethods(proxyDllPath);
        }

        private static void InitializeMethods(string dllFile)
        {
            try
            {
                Assembly proxyAssembly = Assembly.LoadFrom(dllFile);
                // Passing true makes a missing type throw instead of returning null.
                Type type = proxyAssembly.GetType("Autodesk.SubassemblyComposer.CivilRuntime.PLATAFORMA_VARIA_CATEGORIA_SOLO", true);

                _DrawMethod = type.GetMethod("Draw");
                _GetLogicalNamesMethod = type.GetMethod("GetLogicalNames");
                _GetInputParametersMethod = type.GetMethod("GetInputParameters");
                _GetOutputParametersMethod = type.GetMethod("GetOutputParameters");

                _subassemblyProxy = Activator.CreateInstance(type);
            }
            catch(Exception)
            {
            }
        }

        private static void CompileCodes(string sourceCodes, string[] assembliesReferenced, string outputDLLPath)
        {
            // The third argument requests debug information; with GenerateExecutable false the
            // output is a library.
            CompilerParameters compilerParameters = new CompilerParameters(assembliesReferenced, outputDLLPath, true);
            compilerParameters.GenerateExecutable = false;
            
            using (var cProvider = new CSharpCodeProvider())
            {
                var cResults = cProvider.CompileAssemblyFromSource(compilerParameters, sourceCodes);

                // Errors here are thrown from the static constructor, so callers see them wrapped
                // in a TypeInitializationException.
                if (cResults.Errors.HasErrors)
                {
                    throw new System.ApplicationException("Failed to compile assembly from source!" + cResults.Errors.ToString());
                }
            }
        }

        /// <summary>
        /// Each public method invokes its handle with no arguments and discards any return value.
        /// </summary>
        public void Draw()
        {
            _DrawMethod.Invoke(_subassemblyProxy, null);
        }
        public void GetLogicalNames()
        {
            _GetLogicalNamesMethod.Invoke(_subassemblyProxy, null);
        }
        public void GetOutputParameters()
        {
            _GetOutputParametersMethod.Invoke(_subassemblyProxy, null);
        }
        public void GetInputParameters()
        {
            _GetInputParametersMethod.Invoke(_subassemblyProxy, null);
        }
    }
}
