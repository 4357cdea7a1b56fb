/*
 * Dotted OID strings that GetHashOid places in the DigestInfo algorithm field.
 */
namespace CAdESSigner
{
    public static class OID
    {
        public static string SHA1 = "1.3.14.3.2.26";
        public static string SHA256 = "2.16.840.1.101.3.4.2.1";
    }

}
