/*
 * Exercises the signer end to end, mostly by launching the built executable under mono through
 * Run. Run passes the input path, the PIN, the Pk string and an optional output folder, and the
 * tests check the status code that starts its standard output and any signed file it writes. One
 * test builds a SoftHSM token whose certificate list starts with a CA certificate and points the
 * signer at it through SOFTHSM2_CONF. The last test loads the token in-process through TokenHandle
 * and queries its certificate.
 */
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
        /// <summary>
        /// Falls back to the same default that the token script in
        /// SignsWithTheCertificateThatHasAKey uses when TOKEN_PIN is unset, so both reach the same
        /// token.
        /// </summary>
        static readonly string Pin = Environment.GetEnvironmentVariable("TOKEN_PIN") ?? "123456";
        const string Pk = "PK:1234567890123456789";
        const string Module = "/usr/lib/softhsm/libsofthsm2.so";

        // The signer as a user runs it: the built digisignXML.exe with its own config, under mono.
        static string Run(params string[] args)
        {
            // The build configuration is the name of the folder above the test output folder;
            // bin/Release/net48 yields Release, so the tests run the signer built in the same
            // configuration.
            string configuration = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory).Parent.Name;
            string exe = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory,
                "../../../../xmlSigning/bin", configuration, "net48/digisignXML.exe"));
            // Arguments are joined with spaces and not quoted, so callers quote paths themselves.
            var info = new ProcessStartInfo("mono", "\"" + exe + "\" " + string.Join(" ", args))
            {
                UseShellExecute = false,
                RedirectStandardOutput = true
            };
            info.EnvironmentVariables.Remove("MONO_PATH"); // set for the submitter's tests only
            using (Process p = Process.Start(info))
            {
                // Standard output is read to the end before waiting, which keeps the child from
                // blocking on a full pipe; standard error is not captured.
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
            // The surrounding newlines and spaces check that the signer trims the text before
            // signing, while the inner control character must survive untouched.
            File.WriteAllText(input, "\n  HREC\x1dfiling line  \n");

            Assert.StartsWith("00: Sign successfully", Run("\"" + input + "\"", Pin, Pk, "\"" + outDir + "\""));
            // With an output folder given, nothing is written next to the input.
            Assert.False(File.Exists(Path.Combine(dir, "noteSigned.txt")));
            string signed = File.ReadAllText(Path.Combine(outDir, "noteSigned.txt"));

            // The signed file must be the trimmed text followed by exactly these tagged lines,
            // with the base64 signature and certificate captured by the two groups.
            string text = "HREC\x1dfiling line";
            Match m = Regex.Match(signed, "^" + Regex.Escape(text) +
                "\n<START-SIGNATURE>(.+)</START-SIGNATURE>\n<START-CERTIFICATE>(.+)</START-CERTIFICATE>\n<SIGNER-VERSION>V-NCODE_01.05.2013</SIGNER-VERSION>$");
            Assert.True(m.Success, signed);
            var cert = new X509Certificate2(Convert.FromBase64String(m.Groups[2].Value));
            // The signature verifies as PKCS#1 over a SHA-1 digest of the SHA-256 digest of the
            // UTF-8 text, so the expected hash is built in that order.
            byte[] hash = SHA1.Create().ComputeHash(SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(text)));
            var rsa = (RSACryptoServiceProvider)cert.PublicKey.Key;
            Assert.True(rsa.VerifyHash(hash, CryptoConfig.MapNameToOID("SHA1"), Convert.FromBase64String(m.Groups[1].Value)));

            // Without an output folder the signed file lands beside the input.
            Assert.StartsWith("00: Sign successfully", Run("\"" + input + "\"", Pin, Pk));
            // Matching byte for byte with the first run's output also requires the signature to be
            // the same for the same key and text.
            Assert.Equal(signed, File.ReadAllText(Path.Combine(dir, "noteSigned.txt")));

            // A missing output folder is reported as an error only.
            Assert.StartsWith("80:", Run("\"" + input + "\"", Pin, Pk, "\"" + Path.Combine(outDir, "none") + "\""));
        }

        // A token (made by stubs/make-token.sh) that lists a CA certificate, with no key of its own,
        // before the signer's certificate.
        [Fact]
        public void SignsWithTheCertificateThatHasAKey()
        {
            string dir = TempDir();
            string conf = Path.Combine(dir, "softhsm2.conf");
            File.WriteAllText(conf, "directories.tokendir = " + Path.Combine(dir, "tokens") + "\n");
            File.WriteAllText(Path.Combine(dir, "note.txt"), "line");
            // Runs make-token.sh (passed as $0) to create the token, then adds a CA certificate
            // with id 02. It deletes and rewrites the signer certificate until the first listed
            // certificate's label contains ca, and exits 1 after 20 tries.
            const string caFirst = @"set -e; mkdir tokens; bash ""$0"" >/dev/null
                openssl req -x509 -newkey rsa:2048 -nodes -subj /CN=CA -keyout ca.key -out ca.pem 2>/dev/null
                openssl x509 -in ca.pem -outform DER -out ca.der
                t=""pkcs11-tool --module /usr/lib/softhsm/libsofthsm2.so --login --pin ${TOKEN_PIN:-123456}""
                $t --read-object --type cert --id 01 -o signer.der >/dev/null 2>&1
                $t --write-object ca.der --type cert --id 02 --label ca >/dev/null 2>&1
                for i in $(seq 20); do
                    $t --list-objects --type cert 2>/dev/null | grep -m1 label: | grep -q ca && exit 0
                    $t --delete-object --type cert --id 01 >/dev/null 2>&1
                    $t --write-object signer.der --type cert --id 01 --label signer >/dev/null 2>&1
                done; exit 1";
            string makeToken = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../../stubs/make-token.sh");
            // Set in this process so the script and the signer, as child processes, inherit it and
            // use the temporary token directory; it is cleared in finally so later tests see the
            // default token.
            Environment.SetEnvironmentVariable("SOFTHSM2_CONF", conf);
            try
            {
                var info = new ProcessStartInfo("bash", "-c '" + caFirst + "' \"" + makeToken + "\"") { WorkingDirectory = dir, UseShellExecute = false };
                using (Process make = Process.Start(info))
                {
                    make.WaitForExit();
                    Assert.Equal(0, make.ExitCode);
                }
                Assert.StartsWith("00: Sign successfully", Run(Path.Combine(dir, "note.txt"), Pin, Pk));
            }
            finally
            {
                Environment.SetEnvironmentVariable("SOFTHSM2_CONF", null);
            }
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

            // With no arguments the signer prints a message with no numeric code.
            Assert.StartsWith("Parameters invalid", Run());
            Assert.StartsWith("99:", Run("\"" + Path.Combine(dir, "none.txt") + "\"", Pin, Pk));
            Assert.StartsWith("98:", Run(note));
            Assert.StartsWith("97:", Run(note, Pin));
            Assert.StartsWith("96:", Run(note, Pin, "1234567890123456789XYZ"));
            Assert.StartsWith("95", Run(note, Pin, "PK:123"));
            // This code appears at the end of the output rather than the start, so it is compared
            // after trimming trailing whitespace; the PIN 0000 differs from the default PIN.
            Assert.EndsWith("93: Not found usb token", Run(note, "0000", Pk).TrimEnd());
            Assert.StartsWith("92:", Run(empty, Pin, Pk));
            // Content containing startSignature counts as already signed.
            Assert.StartsWith("91:", Run(signedAlready, Pin, Pk));
        }

        [Fact]
        public void TokenContainsOnlyItsOwnCertificate()
        {
            using (JsonSigner signer = TokenHandle.LoadToken(Module, Pin))
            {
                string thumbprint = new X509Certificate2(signer.GetSigningCertificate()).Thumbprint;
                // The thumbprint, 40 uppercase hex digits from X509Certificate2, is passed
                // lowercased; a string of 40 A's has the same length but must match nothing on the
                // token.
                Assert.True(signer.IsCheckTokenContainCert(thumbprint.ToLower()));
                Assert.False(signer.IsCheckTokenContainCert(new string('A', 40)));
            }
        }
    }
}
