using Org.BouncyCastle.Crypto;
using System;
using System.Collections.Generic;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using Net.Pkcs11Interop.HighLevelAPI;
using Net.Pkcs11Interop.Common;
using Org.BouncyCastle.X509;
using Org.BouncyCastle.Asn1;
using Org.BouncyCastle.Asn1.X509;
using Org.BouncyCastle.Asn1.Cms;
using System.Linq;
using Org.BouncyCastle.Crypto.Generators;
using Org.BouncyCastle.Crypto.Parameters;
using Org.BouncyCastle.Asn1.Esf;
using Org.BouncyCastle.Asn1.Tsp;
using Org.BouncyCastle.Asn1.Icao;
using Org.BouncyCastle.X509.Store;
using Org.BouncyCastle.Crypto.Digests;
using Org.BouncyCastle.Utilities;
using Org.BouncyCastle.Crypto.Operators;
using Org.BouncyCastle.Asn1.Pkcs;
using Org.BouncyCastle.Utilities.Collections;

namespace CAdESSigner
{
    public class JsonSigner : IDisposable
    {
        /// <summary>
        /// Whether this object has been disposed
        /// </summary>
        private bool _disposed = false;
        // Slot that keeps USB token
        private ISlot _slot = null;
        // Session instance that slot is keeping inside
        private ISession _session = null;

        /// <summary>
        /// Creates a new instance of JsonSigner
        /// </summary>
        public JsonSigner(ISlot slot,ISession session)
        {
            _slot = slot;
            _session = session;
        }

        public byte[] GetSigningCertificate( )
        {

            if (_disposed)
                throw new ObjectDisposedException(this.GetType().FullName);

            // Prepare attribute template that defines search criteria
            using (ISession session = _slot.OpenSession(SessionType.ReadOnly))
            {
                List<IObjectAttribute> objAttrs = new List<IObjectAttribute>();
                objAttrs.Add(session.Factories.ObjectAttributeFactory.Create(CKA.CKA_CLASS, CKO.CKO_CERTIFICATE));
                objAttrs.Add(session.Factories.ObjectAttributeFactory.Create(CKA.CKA_CERTIFICATE_TYPE, CKC.CKC_X_509));

                // Find all objects matching search criteria
                List<IObjectHandle> objectHandles = _session.FindAllObjects(objAttrs);

                // The signing certificate is the first one whose CKA_ID a private key on the token shares
                IObjectHandle certHandle = objectHandles.Find(handle => _session.FindAllObjects(new List<IObjectAttribute>() {
                    session.Factories.ObjectAttributeFactory.Create(CKA.CKA_CLASS, CKO.CKO_PRIVATE_KEY),
                    session.Factories.ObjectAttributeFactory.Create(CKA.CKA_ID, session.GetAttributeValue(handle, new List<CKA>() { CKA.CKA_ID })[0].GetValueAsByteArray()) }).Count > 0);
                if (certHandle == null)
                    throw new ObjectNotFoundException("No certificate with a private key was found");

                IObjectAttribute certValueAttr = session.GetAttributeValue(certHandle, new List<CKA>() { CKA.CKA_VALUE, CKA.CKA_ID })[0];
                byte[] certData = certValueAttr.GetValueAsByteArray();
                X509Certificate2 cert = new X509Certificate2(certData);
                return cert.RawData;
            }
        }
        public IObjectHandle GetPrivateKey(string certThumbprint) {

            if (_disposed)
                throw new ObjectDisposedException(this.GetType().FullName);

            // Prepare attribute template that defines search criteria
            using (ISession session = _slot.OpenSession(SessionType.ReadOnly))
            {
                List<IObjectAttribute> objAttrs = new List<IObjectAttribute>();
                objAttrs.Add(session.Factories.ObjectAttributeFactory.Create(CKA.CKA_CLASS, CKO.CKO_CERTIFICATE));
                objAttrs.Add(session.Factories.ObjectAttributeFactory.Create(CKA.CKA_CERTIFICATE_TYPE, CKC.CKC_X_509));

                // Find all objects matching search criteria
                List<IObjectHandle> objectHandles = _session.FindAllObjects(objAttrs);
                foreach (var item in objectHandles)
                {
                    IObjectAttribute certValueAttr = session.GetAttributeValue(item, new List<CKA>() { CKA.CKA_VALUE, CKA.CKA_ID })[0];
                    byte[] certData = certValueAttr.GetValueAsByteArray();
                    X509Certificate2 cert = new X509Certificate2(certData);

                    if (certThumbprint.ToLower().Equals(cert.Thumbprint.ToLower()))
                    {
                        // We have cert shred info
                        List<CKA> attributes = new List<CKA>();
                        attributes.Add(CKA.CKA_VALUE);
                        attributes.Add(CKA.CKA_ID);
                        List<IObjectAttribute> foundAttributes = _session.GetAttributeValue(item, attributes);

                        byte[] ckaValue = foundAttributes[0].GetValueAsByteArray();
                        byte[] ckaId = foundAttributes[1].GetValueAsByteArray();
                        return FindPrivateKey(ckaId);
                    }
                }
            }
            return null;
        }
        public bool IsCheckTokenContainCert(string certThumbprint)
        {

            if (_disposed)
                throw new ObjectDisposedException(this.GetType().FullName);

            // Prepare attribute template that defines search criteria
            using (ISession session = _slot.OpenSession(SessionType.ReadOnly))
            {
                List<IObjectAttribute> objAttrs = new List<IObjectAttribute>();
                objAttrs.Add(session.Factories.ObjectAttributeFactory.Create(CKA.CKA_CLASS, CKO.CKO_CERTIFICATE));
                objAttrs.Add(session.Factories.ObjectAttributeFactory.Create(CKA.CKA_CERTIFICATE_TYPE, CKC.CKC_X_509));

                // Find all objects matching search criteria
                List<IObjectHandle> objectHandles = _session.FindAllObjects(objAttrs);
                foreach (var item in objectHandles)
                {
                    IObjectAttribute certValueAttr = session.GetAttributeValue(item, new List<CKA>() { CKA.CKA_VALUE, CKA.CKA_ID })[0];
                    byte[] certData = certValueAttr.GetValueAsByteArray();
                    X509Certificate2 cert = new X509Certificate2(certData);

                    if (certThumbprint.ToLower().Equals(cert.Thumbprint.ToLower()))
                    {
                        // We have cert shred info
                        List<CKA> attributes = new List<CKA>();
                        attributes.Add(CKA.CKA_VALUE);
                        attributes.Add(CKA.CKA_ID);
                        List<IObjectAttribute> foundAttributes = _session.GetAttributeValue(item, attributes);
                        return true;
                    }
                }
            }
            return false;
        }
        public string Sign(string data)
        {
            if (_disposed)
                throw new ObjectDisposedException(this.GetType().FullName);

            if (_session == null)
                throw new Exception("Can not open session");
            // get Chung thu so cua khoa
            byte[] bCert = GetSigningCertificate();
            // chuyen doi sang BouncyCastle X509Certificate
            Org.BouncyCastle.X509.X509Certificate cert = CertUtils.ToBouncyCastleObject(bCert);

            List<Org.BouncyCastle.X509.X509Certificate> chain = new List<Org.BouncyCastle.X509.X509Certificate>();
            chain.Add(cert);

            // Convert bytes into X509Certificate2 instance
            X509Certificate2 certificate = new X509Certificate2(bCert);

            IDigest hashAlgorithm = GetHashGenerator(HashAlgorithm.SHA1);
            // hash bang sha256 tren du lieu
            byte[] sha256Hash = ComputeDigest(GetHashGenerator(HashAlgorithm.SHA256),Encoding.UTF8.GetBytes(data));

            // hash sha1 tren gia tri hash sha256
            byte[] hash = ComputeDigest(hashAlgorithm, sha256Hash);

            string hashOid = GetHashOid(HashAlgorithm.SHA1);
            byte[] digestInfo = CreateDigestInfo(hash, hashOid);

            byte[] signBytes = null;
            // get file key from cert thumbprint
            IObjectHandle objectPrivateKey = GetPrivateKey(certificate.Thumbprint);
            using (ISession session = _slot.OpenSession(SessionType.ReadOnly)) {

                // Initialize CKM_RSA_PKCS mechanism since data were already hashed
                using (IMechanism mechanism = session.Factories.MechanismFactory.Create(CKM.CKM_RSA_PKCS))
                {
                    // Sign data
                    signBytes = session.Sign(mechanism, objectPrivateKey, digestInfo);
                }

            }


            #region Example: Perform signature verification manually
            if (signBytes == null )
            {
                Console.WriteLine("Signing failed");
                return null;
                    
            }
            else
            {
                bool checkSign = CheckHashSignature(signBytes, certificate, hash);
                if (!checkSign)
                {
                    Console.WriteLine("Sign hash failed");
                    return null;
                }
            }
            #endregion
            string sbase64 = Convert.ToBase64String(signBytes);
            sbase64 = "<START-SIGNATURE>"+sbase64+"</START-SIGNATURE>\n";
            string certificateBlock = Convert.ToBase64String(bCert);
            certificateBlock = "<START-CERTIFICATE>" + certificateBlock + "</START-CERTIFICATE>\n";
            string versionSignature = "<SIGNER-VERSION>V-NCODE_01.05.2013</SIGNER-VERSION>";
            // combie all
            return data + '\n' + sbase64+certificateBlock +versionSignature;
        }
        public bool CheckHashSignature(byte[] signBytes, X509Certificate2 cert, byte[] hash)
        {
            try
            {
                RSACryptoServiceProvider rsa = (RSACryptoServiceProvider)cert.PublicKey.Key;
                return rsa.VerifyHash(
                    hash,
                    CryptoConfig.MapNameToOID("SHA1"),
                    signBytes
                    );

            }
            catch (Exception e)
            {
                return false;
            }
        }

        /// <summary>
        /// Finds handle of private key that matches specified criteria
        /// </summary>
        /// <param name="ckaId">Private key CKA_ID</param>
        /// <returns>Handle of private key or null if private key was not found</returns>
        private IObjectHandle FindPrivateKey(byte[] ckaId)
        {
            if (_disposed)
                throw new ObjectDisposedException(this.GetType().FullName);

            if (ckaId == null)
                throw new System.ArgumentException("Private key label and/or id has to be specified");

            // Open RO Session
            using (ISession session = _slot.OpenSession(SessionType.ReadOnly))
            {
                // Prepare attribute template that defines search criteria
                List<IObjectAttribute> objAttrs = new List<IObjectAttribute>();
                objAttrs.Add(session.Factories.ObjectAttributeFactory.Create(CKA.CKA_CLASS, CKO.CKO_PRIVATE_KEY));
                objAttrs.Add(session.Factories.ObjectAttributeFactory.Create(CKA.CKA_KEY_TYPE, CKK.CKK_RSA));
                objAttrs.Add(session.Factories.ObjectAttributeFactory.Create(CKA.CKA_ID, ckaId));

                // Find all objects matching search criteria
                List<IObjectHandle> objectHandles = _session.FindAllObjects(objAttrs);

                // Check if object was found
                if (objectHandles.Count < 1)
                    throw new ObjectNotFoundException(string.Format("Private key with id \"{0}\"  was not found", ConvertUtils.BytesToHexString(ckaId)));

                // Check if only one object matches search criteria
                if (objectHandles.Count > 1)
                    throw new ObjectNotFoundException(string.Format("More than one private key with id \"{0}\"  was found", ConvertUtils.BytesToHexString(ckaId)));

                return objectHandles[0];
            }
        }

        /// <summary>
        /// Gets appropriate OID of hashing algorithm that can be written into DigestInfo ASN.1 structure
        /// </summary>
        /// <param name="hashAlgorithm">Hashing algorithm</param>
        /// <returns>OID of hashing algorithm</returns>
        private static string GetHashOid(HashAlgorithm hashAlgorithm)
        {
            string hashOid = null;

            switch (hashAlgorithm)
            {
                case HashAlgorithm.SHA1: hashOid = OID.SHA1; break;
                case HashAlgorithm.SHA256: hashOid = OID.SHA256; break;
                default: throw new System.NotSupportedException("Unsupported hash algorithm");
            }

            return hashOid;
        }
        /// <summary>
        /// Gets instance of hashing algorithm
        /// </summary>
        /// <param name="hashAlgorithm">Hashing algorithm</param>
        /// <returns>instance of hashing algorithm</returns>
        private static IDigest GetHashGenerator(HashAlgorithm hashAlgorithm)
        {
            IDigest hashAlgorithmInstance = null;

            switch (hashAlgorithm)
            {
                case HashAlgorithm.SHA1: hashAlgorithmInstance = new Sha1Digest(); break;
                case HashAlgorithm.SHA256: hashAlgorithmInstance = new Sha256Digest(); break;
                default: throw new System.NotSupportedException("Unsupported hash algorithm");
            }

            return hashAlgorithmInstance;
        }

        /// <summary>
        /// Creates DigestInfo ASN.1 structure
        /// </summary>
        /// <param name="hash">Hash value</param>
        /// <param name="hashOid">OID of hashing algorithm (can be found in OID class)</param>
        /// <returns>DER encoded DigestInfo ASN.1 structure</returns>
        private static byte[] CreateDigestInfo(byte[] hash, string hashOid)
        {
            // Fill digestAlgorithm field with appropriate value
            DerObjectIdentifier oid = new DerObjectIdentifier(hashOid);
            AlgorithmIdentifier digestAlgorithm = new AlgorithmIdentifier(oid, DerNull.Instance);

            // Create DigestInfo
            DigestInfo digestInfo = new DigestInfo(digestAlgorithm, hash);

            // Encode DigestInfo using DER encoding
            return digestInfo.GetDerEncoded();
        }

        /// <summary>
        /// Computes digest using specified hashing algorithm
        /// </summary>
        /// <param name="digest">Hashing algorithm</param>
        /// <param name="data">Data that should be hashed</param>
        /// <returns>Hash value</returns>
        private static byte[] ComputeDigest(IDigest digest, byte[] data)
        {
            if (digest == null)
                throw new System.ArgumentNullException("digest");

            if (data == null)
                throw new System.ArgumentNullException("data");

            byte[] output = new byte[digest.GetDigestSize()];

            digest.Reset();
            digest.BlockUpdate(data, 0, data.Length);
            digest.DoFinal(output, 0);

            return output;
        }

        #region IDisposable
        /// <summary>
        /// Releases unmanaged and - optionally - managed resources
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources
        /// </summary>
        /// <param name="disposing">True to release both managed and unmanaged resources; false to release only unmanaged resources</param>
        protected virtual void Dispose(bool disposing)
        {
            if (!_disposed)
            {
                if (disposing)
                {

                    if (_session != null)
                    {
                        try { _session.Logout(); }
                        catch { }
                        _session.Dispose();
                        _session = null;
                    }

                    _slot = null;
                }
                // Note disposing has been done.
                _disposed = true;
            }
        }

        /// <summary>
        /// Class destructor that is called by the CLR when the object is ready to be garbage collected
        /// </summary>
        ~JsonSigner()
        {
            Dispose(false);
        }
        #endregion
    }
}
