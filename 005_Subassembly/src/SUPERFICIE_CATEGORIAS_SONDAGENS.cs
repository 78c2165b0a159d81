/*
 * Builds a proxy assembly at runtime and calls it through reflection. The static constructor runs
 * once, before this class is first used. It checks whether the proxy dll beside this assembly
 * needs building, fills a text template from the host executable's folder with this class's name,
 * a file identifier and a version, and compiles it with CodeDom. It then loads the dll and caches
 * four methods and one instance in static fields. The public instance methods only forward to
 * those cached members, so every instance of this class shares one proxy object.
 */
using System;
using System.Reflection;
using System.IO;
using System.Windows.Forms;

namespace Subassembly
{
	internal class SUPERFICIE_CATEGORIAS_SONDAGENS
	{
		/// <summary>
		/// Created in InitializeMethods; every forwarding call below is invoked on this one object.
		/// </summary>
		private static object _subassemblyProxy = null;
		/// <summary>
		/// Found by name with GetMethod, which yields null when the proxy type has no public method
		/// of that name.
		/// </summary>
		private static MethodInfo _DrawMethod = null;
		private static MethodInfo _GetLogicalNamesMethod = null;
		private static MethodInfo _GetInputParametersMethod = null;
		private static MethodInfo _GetOutputParametersMethod = null;
		
		static SUPERFICIE_CATEGORIAS_SONDAGENS()
		{
			string assemblyDir = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);
			string dllFile = Path.Combine(assemblyDir, "af455b03d969428bab6e06661cdc51a2_Proxy.dll");
			string appPath = Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath);
			string template = Path.Combine(appPath, "ProxyDllTemplate.tpl");
			
			bool needsCompile = false;
			if (!File.Exists(dllFile))
			{
				needsCompile = true;
			}
			else
			{
				// An existing dll with no template beside the host executable is loaded as it is.
				if (File.Exists(template))
				{
					// A template written after the dll forces a rebuild: for example, a dll
					// written at 10:00 and a template at 10:05 give dllTime < templateTime.
					DateTime dllTime = File.GetLastWriteTime(dllFile);
					DateTime templateTime = File.GetLastWriteTime(template);
								
					//when the template is newer than the dll, recompile the dll
					if (dllTime < templateTime)
						needsCompile = true;
				}
			}
			
			if (needsCompile)
			{
				//using the template file to compile proxy dll
				string compileCodes = System.IO.File.ReadAllText(template);
				// Replace swaps every occurrence of each placeholder; any placeholder spelled
				// differently stays in the source as it is.
				compileCodes = compileCodes.Replace("%SubassemblyClassName_Proxy%", "SUPERFICIE_CATEGORIAS_SONDAGENS");
                compileCodes = compileCodes.Replace("%XamlFileName_Proxy%", "af455b03d969428bab6e06661cdc51a2");
                compileCodes = compileCodes.Replace("%Version_Proxy%", "12.0.842.0");
										
				//referenced assemblies
				string[] assembliesReferenced = new string[]
				{
					"System.Windows.Forms.dll",
					"Microsoft.CSharp.dll",
					"System.dll",
				};
				
				// The existing dll is deleted first, so the compiler writes a new file at the same
				// path.
				if (File.Exists(dllFile))
					File.Delete(dllFile);
				CompileCodes(compileCodes, assembliesReferenced, dllFile);
			}
				
			// Runs whether or not a compile happened, so an up-to-date dll is loaded without being
			// rebuilt.
			InitializeMethods(dllFile);
		}
		
		private static void InitializeMethods(string dllFile)
		{
			try
			{
				Assembly subassemblyDLL = Assembly.LoadFrom(dllFile);
				// Passing true makes GetType throw when the type is missing, instead of returning
				// null.
				Type subassemblyProxyType = subassemblyDLL.GetType("Autodesk.SubassemblyComposer.CivilRuntime.SUPERFICIE_CATEGORIAS_SONDAGENS", true);
				
				_DrawMethod = subassemblyProxyType.GetMethod("Draw");
					
				_GetLogicalNamesMethod = subassemblyProxyType.GetMethod("GetLogicalNames");
					
				_GetInputParametersMethod = subassemblyProxyType.GetMethod("GetInputParameters");
					
				_GetOutputParametersMethod = subassemblyProxyType.GetMethod("GetOutputParameters");
					            
				_subassemblyProxy = Activator.CreateInstance(subassemblyProxyType);
			}
			catch (Exception)
			{
			}		
		}
		
		private static void CompileCodes(string sourceCodes, string[] assembliesReferenced, string outputDLLPath)
        {
			// The third argument asks for debug information, and GenerateExecutable false makes
			// the output a class library at outputDLLPath.
			System.CodeDom.Compiler.CompilerParameters compilerParam = new System.CodeDom.Compiler.CompilerParameters(assembliesReferenced, outputDLLPath, true);
			compilerParam.GenerateExecutable = false;
			using (Microsoft.CSharp.CSharpCodeProvider cscPrd = new Microsoft.CSharp.CSharpCodeProvider())
			{   
				System.CodeDom.Compiler.CompilerResults compilerResult = cscPrd.CompileAssemblyFromSource(compilerParam, sourceCodes);
				// Only errors stop the build; warnings alone pass.
				if (compilerResult.Errors.HasErrors)
				{
					throw new System.ApplicationException("Failed to compile assembly from source!" + compilerResult.Errors.ToString());
				}
			}
        }
		
		/// <summary>
		/// The argument array is null, so the proxy's Draw must take no parameters; any value it
		/// returns is discarded.
		/// </summary>
		public void Draw()
		{
		    // Call subassembly's method
		    _DrawMethod.Invoke(_subassemblyProxy, null);
		}
		
		public void GetLogicalNames()
		{
		    // Call subassembly's method
		    _GetLogicalNamesMethod.Invoke(_subassemblyProxy, null);
		}
		
		public void GetOutputParameters()
		{
		    // Call subassembly's method
		    _GetOutputParametersMethod.Invoke(_subassemblyProxy, null);
		}
		
		public void GetInputParameters()
		{
		    // Call subassembly's method
		    _GetInputParametersMethod.Invoke(_subassemblyProxy, null);
		}
		
	}
}
