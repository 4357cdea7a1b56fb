/*
 * Selects the digest that JsonSigner's hash and OID helpers map to.
 */
namespace CAdESSigner
{
    public enum HashAlgorithm
    {
        SHA1 = 0,
        SHA256 = 1
    }
}
