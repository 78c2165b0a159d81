// Stand-in for Subassembly Composer's proxy template (ProxyDllTemplate.tpl, installed beside Civil 3D).
// A subassembly's static constructor fills in the three placeholders and compiles this file;
// each method writes one line naming the call, the class, the XAML file and the version.
using System;

namespace Autodesk.SubassemblyComposer.CivilRuntime
{
    public class %SubassemblyClassName_Proxy%
    {
        public %SubassemblyClassName_Proxy%()
        {
        }

        public void Draw()
        {
            Write("Draw");
        }

        public void GetLogicalNames()
        {
            Write("GetLogicalNames");
        }

        public void GetInputParameters()
        {
            Write("GetInputParameters");
        }

        public void GetOutputParameters()
        {
            Write("GetOutputParameters");
        }

        private void Write(string method)
        {
            Console.WriteLine(method + ": class %SubassemblyClassName_Proxy%, XAML file %XamlFileName_Proxy%, version %Version_Proxy%");
        }
    }
}
