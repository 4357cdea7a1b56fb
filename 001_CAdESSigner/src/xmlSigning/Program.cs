/*
 * Command-line entry point that signs a text file with a PKCS#11 token. Arguments are checked in
 * order: input path, PIN, a PK credential and an optional output folder. Each failure prints a
 * numbered status line and exits without signing. The library path comes from the PKCS11_LIBRARY
 * app setting, TokenHandle.LoadToken returns a logged-in JsonSigner, and the trimmed file text is
 * passed to Sign. A non-empty result is written as a new file, and any exception ends with a line
 * starting with 80.
 */
using System;
using System.Configuration;
using WebApplication1.Cms;
using System.IO;

namespace xmlSigning
{
    class Program
    {
        static void Main(string[] args)
        {
            try
            {
                string fileInputPath = null;
                string pin = null;
                string pk = null;
                string SignedFilePath = null ;
                if (args == null || args.Length == 0)
                {
                    Console.WriteLine("Parameters invalid");
                    Console.WriteLine("Please use command line: digisign.exe filePath pin");
                    return;
                }
                fileInputPath = args[0];
                if (String.IsNullOrEmpty(fileInputPath) || !File.Exists(fileInputPath))
                {
                    Console.WriteLine("99: File not found");
                    return;
                }
                pin = (args.Length>1) ? args[1] : null;
                if (String.IsNullOrEmpty(pin))
                {
                    Console.WriteLine("98: Please input smartcard user pin");
                    return;
                }
                pk = (args.Length > 2) ? args[2] : null;
                if (String.IsNullOrEmpty(pk))
                {
                    Console.WriteLine("97: invalid credentials");
                    return;
                }
                if (!pk.StartsWith("PK:", StringComparison.Ordinal))
                {
                    Console.WriteLine("96: Invalid PK Credentials");
                    return;
                }
                // The credential must be "PK:" followed by exactly 19 more characters, 22 in all;
                // for example "PK:" plus "1234567890123456789" passes.
                if (pk.Length !=22)
                {
                    Console.WriteLine("95 :Unauthorised PK");
                    return;
                }
                try
                {
                    SignedFilePath = (args.Length > 1) ? args[3] : null;
                }
                catch(Exception ex ) 
                {
                  
                }
               

                String libraryPathVnptCard = ConfigurationManager.AppSettings["PKCS11_LIBRARY"];
                if (String.IsNullOrEmpty(libraryPathVnptCard))
                {
                    Console.WriteLine("94: Please config pkcs#11 driver in app.config");
                    return;
                }
                
                // Null here covers a missing library, no token, an empty or wrong PIN and any load
                // failure, because LoadToken prints and swallows all of these.
                CAdESSigner.JsonSigner signer = TokenHandle.LoadToken(libraryPathVnptCard, pin);
                if (signer == null)
                {
                    Console.WriteLine("93: Not found usb token");
                    return;
                }
                // Doc file chữ ký

                string xmlData = System.IO.File.ReadAllText(fileInputPath);
                if (String.IsNullOrEmpty(xmlData))
                {
                    Console.WriteLine("92: File content is null");// File data null
                    return;
                }
                // Whitespace around the text is trimmed before the marker check and before
                // signing, so the signed output starts with the trimmed text, not the raw file.
                xmlData = xmlData.Trim();
                if (IsInputFileSigned(xmlData))
                {
                    Console.WriteLine("91: Input file is already signed");
                    return;
                }
                // call ky file
                string Signed = signer.Sign(xmlData);

                // Sign returns null when signing on the token yields nothing or its own
                // verification of the signature fails, which leads to the 90 branch.
                if (!string.IsNullOrEmpty(Signed))
                {
                    string pathToSignOut = "";
                    // With no output folder given, the signed file goes into the input file's
                    // folder; for example C:\in\data.xml gives C:\in\dataSigned.xml.
                    if (String.IsNullOrEmpty(SignedFilePath))
                        pathToSignOut = Path.GetDirectoryName(fileInputPath);
                    else
                        pathToSignOut = SignedFilePath;

                    string extension = Path.GetExtension(fileInputPath);
                    System.IO.File.WriteAllText(Path.Combine( pathToSignOut,Path.GetFileNameWithoutExtension(fileInputPath) + "Signed"+ extension), Signed);
                    Console.WriteLine("00: Sign successfully");
                }
                else
                {
                    Console.WriteLine("90: sign failed");
                }

            }
            catch(Exception ex)
            {
                Console.WriteLine("80: " + ex.ToString());
            }
        }
        /// <summary>
        /// Plain case-sensitive substring test that returns true when either marker appears
        /// anywhere in the text, including inside ordinary content.
        /// </summary>
        public static bool IsInputFileSigned(string data) {
            return data.Contains("startSignature") || data.Contains("startCertificate");
        }



    }
}
