/*
 * Builds a proxy library, on first use of the class, from a text template beside the host
 * executable, then loads it and binds four of its methods by reflection. The static constructor
 * decides whether to recompile, fills the template's placeholders, compiles the source with the C#
 * code provider and hands the library path to InitializeMethods. The instance methods then forward
 * each call to the one shared proxy object, so every instance uses the same static state, which is
 * set once per application domain.
 */
namespace Subassembly
{
    using System;
    using System.IO;
    using System.Reflection;
    using System.CodeDom.Compiler;
    using Microsoft.CSharp;
    using System.Windows.Forms;
    internal class TALUDE_NOTA_DE_SERVIÇO_DER_SP_2018
    {
        private static object _subassemblyProxy = null;
        private static MethodInfo _DrawMethod = null;
        private static MethodInfo _GetLogicalNamesMethod = null;
        private static MethodInfo _GetInputParametersMethod = null;
        private static MethodInfo _GetOutputParametersMethod = null;
        static TALUDE_NOTA_DE_SERVIÇO_DER_SP_2018()
        {
            _subassemblyProxy = null;
            _DrawMethod = null;
            _GetLogicalNamesMethod = null;
            _GetInputParametersMethod = null;
            _GetOutputParametersMethod = null;
            // Load subassembly proxy.
            string currentAssemblyPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            // The proxy library sits in this assembly's directory, while the template is read from
            // the host executable's directory, so the two paths can differ.
            string proxyDllPath = Path.Combine(currentAssemblyPath, "396a87c1a3274641a544f3e56b0161d0_Proxy.dll");
            string appInstallPath = Path.GetDirectoryName(Application.ExecutablePath);
            string proxyTemplatePath = Path.Combine(appInstallPath, "ProxyDllTemplate.tpl");
            // Recompile when the library is missing, or when it exists and the template's last
            // write time is later. For example, a template saved after the library was built
            // forces a rebuild.
            bool needRecompileProxy = false;
            if (!File.Exists(proxyDllPath))
            {
                needRecompileProxy = true;
            }
            else
            {
                if (File.Exists(proxyTemplatePath))
                {
                    DateTime proxyWriteTime = File.GetLastWriteTime(proxyDllPath);
                    DateTime templateWriteTime = File.GetLastWriteTime(proxyTemplatePath);
                    if (proxyWriteTime < templateWriteTime)
                    {
                        needRecompileProxy = true;
                    }
                }
                else
                {
                    // Existing DLL but no template: the existing DLL is loaded below.
                }
            }
            if (needRecompileProxy)
            {
                string proxyCodes = File.ReadAllText(proxyTemplatePath);
                // Fill three placeholders in the template with values fixed here: the class name,
                // a file name and a version string.
                proxyCodes = proxyCodes.Replace("%SubassemblyClassName_Proxy%", "TALUDE_NOTA_DE_SERVIÇO_DER_SP_2018");
                proxyCodes = proxyCodes.Replace("%XamlFileName_Proxy%", "396a87c1a3274641a544f3e56b0161d0");
                proxyCodes = proxyCodes.Replace("%Version_Proxy%", "12.0.588.0");
                // Assemblies the generated source is compiled against.
                string[] assemblies = new String[3] {"System.Windows.Forms.dll",
                        "Microsoft.CSharp.dll",
                        "System.dll"};
                // Remove the old library before the new one is written to the same path.
                if (File.Exists(proxyDllPath))
                {
                    File.Delete(proxyDllPath);
                }
                CompileCodes(proxyCodes, assemblies, proxyDllPath);
            }
            // Runs whether or not compilation happened, so an existing, up-to-date library is
            // loaded as it is.
            InitializeMethods(proxyDllPath);
        }
        private static void InitializeMethods(string dllFile)
        {
            try
            {
                // LoadFrom loads the library by path, and GetType with true throws if the named
                // type is absent. Any exception in this block is caught and discarded, so fields
                // not yet assigned stay null.
                Assembly subassemblyAssembly = Assembly.LoadFrom(dllFile);
                Type subassemblyType = subassemblyAssembly.GetType("Autodesk.SubassemblyComposer.CivilRuntime.TALUDE_NOTA_DE_SERVIÇO_DER_SP_2018", true);
                _DrawMethod = subassemblyType.GetMethod("Draw");
                _GetLogicalNamesMethod = subassemblyType.GetMethod("GetLogicalNames");
                _GetInputParametersMethod = subassemblyType.GetMethod("GetInputParameters");
                _GetOutputParametersMethod = subassemblyType.GetMethod("GetOutputParameters");
                _subassemblyProxy = Activator.CreateInstance(subassemblyType);
            }
            catch (Exception)
            {
            }
        }
        private static void CompileCodes(string sourceCodes, string[] assembliesReferenced, string outputDLLPath)
        {
            // The third argument asks for debug information; the library is written to outputDLLPath.
            CompilerParameters cp = new CompilerParameters(assembliesReferenced, outputDLLPath, true);
            // With GenerateExecutable set to false, the output is a class library rather than an
            // executable.
            cp.GenerateExecutable = false;
            using (CSharpCodeProvider provider = new CSharpCodeProvider())
            {
                CompilerResults results = provider.CompileAssemblyFromSource(cp, sourceCodes);
                // On any compile error, throw with the error collection's text. Because this is
                // reached from the static constructor, the exception surfaces as a
                // TypeInitializationException on first use of the class.
                if (results.Errors.HasErrors)
                {
                    throw new System.ApplicationException(string.Format("Failed to compile assembly from source!{0}", results.Errors.ToString()));
                }
            }
        }
        /// <summary>
        /// Like the three methods below, passes no arguments and invokes the bound method on the
        /// shared proxy instance.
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
