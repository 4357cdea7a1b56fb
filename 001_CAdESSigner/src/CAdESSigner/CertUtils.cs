using System;
using System.Security.Cryptography;
using Org.BouncyCastle.X509;

namespace CAdESSigner
{
    public static class CertUtils
    {
        /// <summary>
        /// X509CertificateParser instance
        /// </summary>
        private static X509CertificateParser _x509CertificateParser = new X509CertificateParser();

        /// <summary>
        /// Converts byte array into instance of Org.BouncyCastle.X509.X509Certificate class
        /// </summary>
        /// <param name="data">Byte array that should be converted</param>
        /// <returns>Instance of Org.BouncyCastle.X509.X509Certificate class</returns>
        public static X509Certificate ToBouncyCastleObject(byte[] data)
        {
            if (data == null)
                throw new System.ArgumentNullException("data");

            // Parse certificate
            Org.BouncyCastle.X509.X509Certificate cert = _x509CertificateParser.ReadCertificate(data); 

            if (cert == null)
                throw new CryptographicException("Cannot find the requested object.");

            return cert;
        }
    }
}
