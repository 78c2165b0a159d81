/*
 * Builds a proxy assembly from a text template the first time the class is used, then calls into
 * it by reflection. The static constructor decides whether the proxy DLL beside this assembly must
 * be rebuilt. If so, it fills placeholders in the template and compiles it with CompileCodes.
 * InitializeMethods then loads the DLL, looks up four methods and creates one shared proxy
 * instance. Each public instance method forwards to one of those cached methods on that shared
 * instance, so every ACOSTAMENTODERSP object drives the same proxy.
 */
using System;
using System.Reflection;
using System.IO;
using Microsoft.CSharp;
using System.CodeDom;
using System.CodeDom.Compiler;

namespace Subassembly
{
	class ACOSTAMENTODERSP
	{
        /// <summary>
        /// A static constructor runs once per application domain, before the first use of the type,
        /// so the check, compile and load happen only once.
        /// </summary>
        static ACOSTAMENTODERSP()
        {
            _subassemblyProxy = null;
            _DrawMethod = null;
            _GetLogicalNamesMethod = null;
            _GetInputParametersMethod = null;
            _GetOutputParametersMethod = null;

            string current_dir = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);
            // The proxy DLL sits in the folder of this executing assembly.
            string ProxyDllPath = Path.Combine(current_dir, "57f2cf5aa21e4c9b906810b5a8456e94_Proxy.dll");

            string executable_dir = Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath);
            // The template is looked up in the host executable's folder, which can differ from the
            // proxy's folder.
            string template_source_path = Path.Combine(executable_dir, "ProxyDllTemplate.tpl");

            bool recreate_dll = false;
            if (!File.Exists(ProxyDllPath))
            {
                recreate_dll = true;
            }
            else if (File.Exists(template_source_path))
            {
                DateTime assembly_time = File.GetLastWriteTime(ProxyDllPath);
                DateTime template_time = File.GetLastWriteTime(template_source_path);
                // The proxy is rebuilt when it is older than the template. For example, a DLL
                // written at 10:00 and a template saved at 10:05 gives assembly_time <
                // template_time, so recreate_dll becomes true.
                if (assembly_time < template_time)
                {                 
                    recreate_dll = true; 
                }
            }
            else
            {
                // A proxy but no template: the existing proxy is loaded below.
            }

            // write the C# source code to the generated Dll
            if (recreate_dll)
            {
                string SourceCodes = File.ReadAllText(template_source_path);
                // String.Replace substitutes every occurrence of each placeholder, not just the
                // first one.
                SourceCodes = SourceCodes.Replace("%SubassemblyClassName_Proxy%", "ACOSTAMENTODERSP");
                SourceCodes = SourceCodes.Replace("%XamlFileName_Proxy%", "57f2cf5aa21e4c9b906810b5a8456e94");
                SourceCodes = SourceCodes.Replace("%Version_Proxy%", "10.4.524.0");

                string[] assemblies = new string[]
                {
                    "System.Windows.Forms.dll",
                    "Microsoft.CSharp.dll",
                    "System.dll"
                };
                if (File.Exists(ProxyDllPath))
                {
                    // The old proxy is removed before compiling, so the compiler writes the output
                    // path from scratch.
                    File.Delete(ProxyDllPath);
                }
                CompileCodes(SourceCodes, assemblies, ProxyDllPath);
            }
            // Loading runs whether or not a rebuild happened.
            InitializeMethods(ProxyDllPath);
        }

        static void InitializeMethods(String dllFile)
        {
            try
            {
                Assembly Asm = Assembly.LoadFrom(dllFile);
                // Passing true makes GetType throw when the type is absent, which ends in the
                // catch below.
                Type oType = Asm.GetType("Autodesk.SubassemblyComposer.CivilRuntime.ACOSTAMENTODERSP", true);
                _DrawMethod = oType.GetMethod("Draw");
                _GetLogicalNamesMethod = oType.GetMethod("GetLogicalNames");
                _GetInputParametersMethod = oType.GetMethod("GetInputParameters");
                _GetOutputParametersMethod = oType.GetMethod("GetOutputParameters");
                // Activator.CreateInstance needs a public parameterless constructor on the proxy
                // type.
                _subassemblyProxy = Activator.CreateInstance(oType);
            }
            catch (Exception)
            {
            }
        }

        static void CompileCodes(String sourceCodes, string[] assembliesReferenced, String outputDLLPath)
        {
            // The final true asks for debug information; the assembly is written to outputDLLPath.
            CompilerParameters param = new CompilerParameters(assembliesReferenced, outputDLLPath, true);
            param.GenerateExecutable = false;

            using (var provider = new CSharpCodeProvider())
            {
                CompilerResults cr = provider.CompileAssemblyFromSource(param, sourceCodes);
                if (cr.Errors.HasErrors)
                {
                    // Because this is reached from the static constructor, the exception surfaces
                    // to callers wrapped in a TypeInitializationException.
                    throw new ApplicationException("Failed to compile assembly from source!" + cr.Errors.ToString());
                }
            }
        }

        public void Draw()
        {
            // A null argument array means the proxy method must take no parameters, and any return
            // value is discarded.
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

        /// <summary>
        /// These fields are static, so all instances share one proxy object and one set of methods.
        /// </summary>
        static Object _subassemblyProxy;
        static MethodInfo _DrawMethod;
        static MethodInfo _GetLogicalNamesMethod;
        static MethodInfo _GetInputParametersMethod;
        static MethodInfo _GetOutputParametersMethod;
    };
}
