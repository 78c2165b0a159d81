/*
 * Builds or reuses a proxy DLL generated from a text template, then loads it through reflection
 * and forwards four parameterless calls to it. The static constructor runs once, before the class
 * is first used. It compiles the template into the DLL when needed, then calls InitializeMethods,
 * which fills the shared static fields. The public instance methods only read those fields, so
 * every instance talks to the same single proxy object.
 */
using System;
using System.Reflection;
using System.Windows.Forms;
using System.IO;

namespace Subassembly
{
    internal class ACOSTAMENTO_DER_SP
    {
        #region fields

        /// <summary>
        /// Shared by every instance and set only by InitializeMethods; all five stay null if
        /// loading fails.
        /// </summary>
        private static object _subassemblyProxy = null;
        private static MethodInfo _DrawMethod = null;
        private static MethodInfo _GetLogicalNamesMethod = null;
        private static MethodInfo _GetInputParametersMethod = null;
        private static MethodInfo _GetOutputParametersMethod = null;

        #endregion fields

        #region constructor
        static ACOSTAMENTO_DER_SP ()
        {
            //Generate the proxy DLL from parsing the ProxyDLLSourceCode template file.
            string applicationPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            // The DLL is kept beside this assembly, while the template is looked up beside the
            // host executable, which can be a different folder.
            string proxyDLLFile = Path.Combine(applicationPath, "092664ff899444e3a8191038ea9c5790_Proxy.dll");
            string codeTemplateFilePath = Path.GetDirectoryName(Application.ExecutablePath);
            string proxyCodeTemplateFile = Path.Combine(codeTemplateFilePath, "ProxyDllTemplate.tpl");
            // A rebuild happens when the DLL is missing, or when the template was written after
            // the DLL. For example, a DLL written yesterday and a template edited today means the
            // DLL is rebuilt.
            bool needRecompileProxyDLL = false;
            if (!File.Exists(proxyDLLFile))
                needRecompileProxyDLL = true;
            else
            {
                if (File.Exists(proxyCodeTemplateFile))
                {
                    DateTime proxyDLLLastWriteTime = File.GetLastWriteTime(proxyDLLFile);
                    DateTime proxyTemplateFileLastWriteTime = File.GetLastWriteTime(proxyCodeTemplateFile);
                    if (proxyDLLLastWriteTime < proxyTemplateFileLastWriteTime)
                        needRecompileProxyDLL = true;
                }
                else
                {
                    //No code template: the existing DLL is loaded below.
                }
            }

            if (needRecompileProxyDLL)
            {
                //Generate proxy dll
                string sourceCodes = File.ReadAllText(proxyCodeTemplateFile);
                // The placeholders are filled so the generated type carries the class name that
                // InitializeMethods asks for by name.
                sourceCodes = sourceCodes.Replace("%SubassemblyClassName_Proxy%", "ACOSTAMENTO_DER_SP");
                sourceCodes = sourceCodes.Replace("%XamlFileName_Proxy%", "092664ff899444e3a8191038ea9c5790");
                sourceCodes = sourceCodes.Replace("%Version_Proxy%", "12.0.842.0");
                string[] assembliesReferenced = { "System.Windows.Forms.dll", "Microsoft.CSharp.dll", "System.dll" };
                if (File.Exists(proxyDLLFile))
                {
                    // Removing the old DLL first means that if compiling fails, the next start
                    // finds no DLL and tries again.
                    File.Delete(proxyDLLFile);
                }
                // A failed compile throws out of the static constructor, so InitializeMethods is
                // skipped and the class cannot be initialized.
                CompileCodes(sourceCodes, assembliesReferenced, proxyDLLFile);
            }

            // This runs both after a fresh compile and when the existing DLL is reused.
            InitializeMethods(proxyDLLFile);
        }

        private static void InitializeMethods(string dllFile)
        {
            try
            {
                Assembly assembly = Assembly.LoadFrom(dllFile);
                // Passing true makes a missing type throw, which the catch below absorbs.
                Type type = assembly.GetType("Autodesk.SubassemblyComposer.CivilRuntime.ACOSTAMENTO_DER_SP", true);
                _DrawMethod = type.GetMethod("Draw");
                _GetLogicalNamesMethod = type.GetMethod("GetLogicalNames");
                _GetInputParametersMethod = type.GetMethod("GetInputParameters");
                _GetOutputParametersMethod = type.GetMethod("GetOutputParameters");

                //Create instance of the subassembly proxy class.
                _subassemblyProxy = Activator.CreateInstance(type);
            }
            catch (Exception)
            {
            }
        }

        private static void CompileCodes(string sourceCodes, string[] assembliesReferenced, string outputDLLPath)
        {
            //Add compile parameters
            System.CodeDom.Compiler.CompilerParameters compilerParams = new System.CodeDom.Compiler.CompilerParameters(assembliesReferenced, outputDLLPath, true);
            compilerParams.GenerateExecutable = false;

            //Compile
            using (Microsoft.CSharp.CSharpCodeProvider csc = new Microsoft.CSharp.CSharpCodeProvider())
            {
                System.CodeDom.Compiler.CompilerResults compilerResults =
                    csc.CompileAssemblyFromSource(compilerParams, sourceCodes);

                if (compilerResults.Errors.HasErrors)
                {
                    throw new ApplicationException("Failed to compile assembly from source!" + compilerResults.Errors.ToString());
                }
            }
        }
        #endregion constructor

        #region methods

        /// <summary>
        /// Each forwarding method invokes the proxy's method of the same name with no arguments and
        /// discards any return value.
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
        #endregion methods
    }
}
