// The subassembly parts 004-009 as Civil 3D runs them: the example host creates the class and
// calls its four methods. A static constructor runs once per process, so every run of the host
// is a process of its own, on copies of the host and the part in a temp folder.
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using Xunit;

namespace Subassembly.Tests
{
    /// <summary>
    /// xUnit creates a new instance for each test case and calls Dispose after it, so every case
    /// works in its own temp folder and leaves nothing behind.
    /// </summary>
    public class SubassemblyTests : IDisposable
    {
        // part folder, assembly name, class, XAML file, version
        public static readonly object[][] Parts =
        {
            new object[] { "004_Subassembly", "ACOSTAMENTO_DER_SP", "ACOSTAMENTO_DER_SP", "092664ff899444e3a8191038ea9c5790", "12.0.842.0" },
            new object[] { "005_Subassembly", "SUPERFICIE_CATEGORIAS_SONDAGENS", "SUPERFICIE_CATEGORIAS_SONDAGENS", "af455b03d969428bab6e06661cdc51a2", "12.0.842.0" },
            new object[] { "006_Subassembly", "SuperficieCategoriasSondagens", "SuperficieCategoriasSondagens", "799e087b8c6d4a20b6e15f0554438177", "10.4.524.0" },
            new object[] { "007_Subassembly", "PLATAFORMA_VARIA_CATEGORIA_SOLO", "PLATAFORMA_VARIA_CATEGORIA_SOLO", "bc10c0a721c94874bc3c4eecdbd0888e", "12.0.842.0" },
            new object[] { "008_Subassembly", "TALUDE_NOTA_DE_SERVICO_DER_SP_2018", "TALUDE_NOTA_DE_SERVIÇO_DER_SP_2018", "396a87c1a3274641a544f3e56b0161d0", "12.0.588.0" },
            new object[] { "009_Subassembly", "ACOSTAMENTODERSP", "ACOSTAMENTODERSP", "57f2cf5aa21e4c9b906810b5a8456e94", "10.4.524.0" },
        };

        /// <summary>
        /// Gives the order of lines in the expected output; Start builds one line for each name.
        /// </summary>
        static readonly string[] Calls = { "GetLogicalNames", "GetInputParameters", "GetOutputParameters", "Draw" };
        /// <summary>
        /// Older than any file the build or a run writes, so setting it on one file makes the other
        /// compare as newer, or as equal when both get it.
        /// </summary>
        static readonly DateTime Old = new DateTime(2000, 1, 1);

        /// <summary>
        /// The "N" format drops the hyphens from the GUID, giving each instance a folder name of
        /// its own.
        /// </summary>
        readonly string temp = Path.Combine(Path.GetTempPath(), "subassembly-" + Guid.NewGuid().ToString("N"));
        string host, part, proxy, template, cls, expected;

        // The host's output in temp/host, the part's DLL in temp/part, then a first run.
        string Start(string folder, string asm, string name, string xaml, string version)
        {
            string bin = Path.GetDirectoryName(typeof(SubassemblyTests).Assembly.Location);
            // Four levels up from the output folder, for example
            // tests/Subassembly.Tests/bin/Debug, is the repository root.
            string root = Path.GetFullPath(Path.Combine(bin, "..", "..", "..", ".."));
            // The last folder name, such as Debug, picks the matching build of the host and the
            // part.
            string config = Path.GetFileName(bin);
            string hostDir = Directory.CreateDirectory(Path.Combine(temp, "host")).FullName;
            string partDir = Directory.CreateDirectory(Path.Combine(temp, "part")).FullName;
            // Copies the whole build output, so the template sits beside Host.exe, where the
            // proxy's static constructor looks for it.
            foreach (string f in Directory.GetFiles(Path.Combine(root, "stubs", "Host", "bin", config)))
                File.Copy(f, Path.Combine(hostDir, Path.GetFileName(f)));
            host = Path.Combine(hostDir, "Host.exe");
            template = Path.Combine(hostDir, "ProxyDllTemplate.tpl");
            part = Path.Combine(partDir, asm + ".dll");
            File.Copy(Path.Combine(root, folder, "src", "bin", config, asm + ".dll"), part);
            // The proxy DLL lands beside the part, because the constructor joins the part's folder
            // with the XAML name and "_Proxy.dll".
            proxy = Path.Combine(partDir, xaml + "_Proxy.dll");
            cls = name;
            expected = string.Concat(Calls.Select(c => c + ": class " + name + ", XAML file " + xaml + ", version " + version + "\n"));
            // No proxy DLL exists yet, so this first run compiles one from the template.
            return Run(0);
        }

        string Run(int exitCode)
        {
            var psi = new ProcessStartInfo("mono", "\"" + host + "\" \"" + part + "\" " + cls)
            {
                UseShellExecute = false, RedirectStandardOutput = true, StandardOutputEncoding = Encoding.UTF8
            };
            // A UTF-8 locale, together with the UTF-8 output encoding, keeps the Ç in the 008
            // class name intact.
            psi.EnvironmentVariables["LANG"] = "C.UTF-8";
            using (Process p = Process.Start(psi))
            {
                // Reads the whole output before waiting, so a full pipe cannot stall the child.
                string output = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                // Passing the output as the message shows what the host printed when the exit code
                // differs.
                Assert.True(exitCode == p.ExitCode, output);
                return output;
            }
        }

        public void Dispose()
        {
            if (Directory.Exists(temp)) Directory.Delete(temp, true);
        }

        [Theory, MemberData(nameof(Parts))]
        public void FourCallsReachTheCompiledProxy(string folder, string asm, string name, string xaml, string version)
        {
            string output = Start(folder, asm, name, xaml, version);
            Assert.Equal(expected, output);
            Assert.True(File.Exists(proxy));
        }

        [Theory, MemberData(nameof(Parts))]
        public void TemplateNewerThanProxyDllRebuildsIt(string folder, string asm, string name, string xaml, string version)
        {
            Start(folder, asm, name, xaml, version);
            // Making the DLL older than the template forces a recompile, which gives the new DLL a
            // current write time.
            File.SetLastWriteTime(proxy, Old);
            Assert.Equal(expected, Run(0));
            Assert.True(File.GetLastWriteTime(proxy) > Old);
        }

        [Theory, MemberData(nameof(Parts))]
        public void TemplateNotNewerKeepsProxyDll(string folder, string asm, string name, string xaml, string version)
        {
            Start(folder, asm, name, xaml, version);
            File.SetLastWriteTime(proxy, Old);
            // With both files set to Old the times are equal, and only a strictly newer template
            // triggers a rebuild, so the DLL keeps its time.
            File.SetLastWriteTime(template, Old);
            Assert.Equal(expected, Run(0));
            Assert.Equal(Old, File.GetLastWriteTime(proxy));
        }

        [Theory, MemberData(nameof(Parts))]
        public void ProxyDllWithoutTemplateIsLoaded(string folder, string asm, string name, string xaml, string version)
        {
            Start(folder, asm, name, xaml, version);
            // With the DLL present and no template, the constructor loads the existing DLL without
            // reading the template.
            File.Delete(template);
            Assert.Equal(expected, Run(0));
        }
    }
}
