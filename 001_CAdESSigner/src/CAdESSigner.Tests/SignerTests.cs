using System;
using System.Diagnostics;
using System.IO;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Text.RegularExpressions;
using WebApplication1.Cms;
using Xunit;

namespace CAdESSigner.Tests
{
    public class SignerTests
    {
        static readonly string Pin = Environment.GetEnvironmentVariable("TOKEN_PIN") ?? "123456";
        const string Pk = "PK:1234567890123456789";
        const string Module = "/usr/lib/softhsm/libsofthsm2.so";

        // The signer as a user runs it: the built digisignXML.exe with its own config, under mono.
        static string Run(params string[] args)
        {
            string configuration = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory).Parent.Name;
            string exe = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory,
                "../../../../xmlSigning/bin", configuration, "net48/digisignXML.exe"));
            var info = new ProcessStartInfo("mono", "\"" + exe + "\" " + string.Join(" ", args))
            {
                UseShellExecute = false,
                RedirectStandardOutput = true
            };
            info.EnvironmentVariables.Remove("MONO_PATH"); // set for the submitter's tests only
            using (Process p = Process.Start(info))
            {
                string output = p.StandardOutput.ReadToEnd();
                p.WaitForExit();
                return output;
            }
        }

        static string TempDir()
        {
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(dir);
            return dir;
        }

        [Fact]
        public void SignsFileWithTokenIntoFolder()
        {
            string dir = TempDir();
            string outDir = TempDir();
            string input = Path.Combine(dir, "note.txt");
            File.WriteAllText(input, "\n  HREC\x1dfiling line  \n");

            Assert.StartsWith("00: Sign successfully", Run("\"" + input + "\"", Pin, Pk, "\"" + outDir + "\""));
            Assert.False(File.Exists(Path.Combine(dir, "noteSigned.txt")));
            string signed = File.ReadAllText(Path.Combine(outDir, "noteSigned.txt"));

            string text = "HREC\x1dfiling line";
            Match m = Regex.Match(signed, "^" + Regex.Escape(text) +
                "\n<START-SIGNATURE>(.+)</START-SIGNATURE>\n<START-CERTIFICATE>(.+)</START-CERTIFICATE>\n<SIGNER-VERSION>V-NCODE_01.05.2013</SIGNER-VERSION>$");
            Assert.True(m.Success, signed);
            var cert = new X509Certificate2(Convert.FromBase64String(m.Groups[2].Value));
            byte[] hash = SHA1.Create().ComputeHash(SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(text)));
            var rsa = (RSACryptoServiceProvider)cert.PublicKey.Key;
            Assert.True(rsa.VerifyHash(hash, CryptoConfig.MapNameToOID("SHA1"), Convert.FromBase64String(m.Groups[1].Value)));

            // Without an output folder the signed file lands beside the input.
            Assert.StartsWith("00: Sign successfully", Run("\"" + input + "\"", Pin, Pk));
            Assert.Equal(signed, File.ReadAllText(Path.Combine(dir, "noteSigned.txt")));
        }

        [Fact]
        public void RefusalsPrintTheirCodes()
        {
            string dir = TempDir();
            string note = Path.Combine(dir, "note.txt");
            File.WriteAllText(note, "line");
            string empty = Path.Combine(dir, "empty.txt");
            File.WriteAllText(empty, "");
            string signedAlready = Path.Combine(dir, "old.txt");
            File.WriteAllText(signedAlready, "line\nstartSignature");

            Assert.StartsWith("Parameters invalid", Run());
            Assert.StartsWith("99:", Run("\"" + Path.Combine(dir, "none.txt") + "\"", Pin, Pk));
            Assert.StartsWith("98:", Run(note));
            Assert.StartsWith("97:", Run(note, Pin));
            Assert.StartsWith("96:", Run(note, Pin, "1234567890123456789XYZ"));
            Assert.StartsWith("95", Run(note, Pin, "PK:123"));
            Assert.EndsWith("93: Not found usb token", Run(note, "0000", Pk).TrimEnd());
            Assert.StartsWith("92:", Run(empty, Pin, Pk));
            Assert.StartsWith("91:", Run(signedAlready, Pin, Pk));
        }

        [Fact]
        public void TokenContainsOnlyItsOwnCertificate()
        {
            using (JsonSigner signer = TokenHandle.LoadToken(Module, Pin))
            {
                string thumbprint = new X509Certificate2(signer.GetSigningCertificate()).Thumbprint;
                Assert.True(signer.IsCheckTokenContainCert(thumbprint.ToLower()));
                Assert.False(signer.IsCheckTokenContainCert(new string('A', 40)));
            }
        }
    }
}
